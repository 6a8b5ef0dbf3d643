Option Explicit On

Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility

''' <summary>
''' Smoke and full tests for OmniScan setup. Each test adds to nNumTests whether or not it passes.
''' </summary>
Public Class CTesting

#Region "T E S T S"
  '-------------------------------------------------
  '
  '             O M N I S C A N   T e s t s
  '
  '-------------------------------------------------
  '           S E T U P   A N D   C L E A N U P
  '-------------------------------------------------
  Private mbIsLanraFenetupCompleted As Boolean = False ' use to check if setup was complete before running test

  Private Function IsLanraFenetupCompleted(ByRef nNumTests As Integer, _
                                            ByRef nNumFailed As Integer) As Boolean
    ' used to verify for tests that requires setup

    Try
      ' An exception reaching the Catch returns False and leaves the flag unset, so the next call
      ' runs setup again.
      If Not mbIsLanraFenetupCompleted Then
        Call TestLanraFenetup(True, nNumTests, nNumFailed)
      End If
      mbIsLanraFenetupCompleted = True
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Sub RunAllPrilaVikFullTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, _
                                   ByRef nNumFailed As Integer)

    Dim sFunctName As String = String.Empty

    Try

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Sub RunOmniDataFullTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, _
                                  ByRef nNumFailed As Integer)

    Dim sFunctName As String = String.Empty

    Try

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Sub RunOmniScanFullTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, _
                                  ByRef nNumFailed As Integer)

    Dim sFunctName As String = String.Empty

    Try
      ' Setup runs before the form test. A passing setup sets mbIsLanraFenetupCompleted, so the
      ' form test does not run setup again.
      Call TestLanraFenetup(bErrorOnFailure, nNumTests, nNumFailed)
      Call TestOmniScanAddStartListForm(bErrorOnFailure, nNumTests, nNumFailed, True)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Sub RunGroupTraderFullTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, _
                                     ByRef nNumFailed As Integer)
    Dim sFunctName As String = String.Empty

    Try

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Sub RunAllPrilaVikSmokeTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, _
                                    ByRef nNumFailed As Integer)
    Dim sFunctName As String = String.Empty

    Try
      Call RunLanraFenmokeTests(bErrorOnFailure, nNumTests, nNumFailed)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Sub RunOmniDataSmokeTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
    Dim sFunctName As String = String.Empty

    Try

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Sub RunLanraFenmokeTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
    Dim sFunctName As String = String.Empty

    Try
      Log("Start OmniScan Smoke tests.")

      ' When setup passes this adds 2 to nNumTests: this setup and the form test itself.
      Call TestLanraFenetup(bErrorOnFailure, nNumTests, nNumFailed)
      Call TestOmniScanAddStartListForm(bErrorOnFailure, nNumTests, nNumFailed, False)

      Log("OmniScan Smoke tests completed.")
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Sub RunGroupTraderSmokeTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
    Dim sFunctName As String = String.Empty

    Try
      Log("Start Group Trader Smoke tests.")

      Log("Group Trader Smoke tests completed.")
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Sub TestLanraFenetup(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
    '         S E T U P   V A L I D A T I O N
    ' This test verifies that we have all the basic components
    ' of the application running
    ' Goals: Test will verify that we have the following
    '        Symbollistmanager initialized
    '        at least 1 folder
    '        at least 1 list per folder
    ' NOTE: we are enforcing for a Symbollist per folder
    '       but it might be possible that a user has deleted all the
    '       lists from a folder. If this happen we will need to modify
    '       the test.
    Dim sFunctName As String = String.Empty

    Try
      nNumTests += 1
      Try
        Log("Start TestLanraFenetup test.")

        ' it will fail if OmniScan is not entitled or not installed.
        If Not gbOmniScanEntitled Then Throw New Exception("OmniScan is not entitled for the current user.")
        If Not gbOmniScanInstalled Then Throw New Exception("OmniScan is not installed for the current user.")

        If goSymbolListManager Is Nothing Then Throw New Exception("SymbolListManager is Nothing")
        If goSymbolListManager.Folders Is Nothing Then Throw New Exception("Folders Collection is Nothing")
        If goSymbolListManager.Folders.Count = 0 Then Throw New Exception("Folders Collection count is zero.")
        ' Only the first folder is checked for lists here.
        If goSymbolListManager.Folders(0).Lists.Count = 0 Then Throw New Exception("Lists Collection count is zero.")
        mbIsLanraFenetupCompleted = True

      Catch ex As Exception
        ' A failed check is counted in nNumFailed. With bErrorOnFailure, the
        ' message is rethrown with the test name prefixed.
        nNumFailed += 1
        If bErrorOnFailure Then
          Throw New Exception("TestLanraFenetup Failed: " & ex.Message)
        End If
      Finally
        Log("Completed TestLanraFenetup test.")
      End Try
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub

  Public Sub TestOmniScanAddStartListForm(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer, ByVal bFullTest As Boolean)
    Dim nFolderLoop As Integer, nListLoop As Integer, nEndListLoop As Integer
    Dim oListForm As frmSelectSymbolList
    Dim sFunctName As String = String.Empty

    Try
      ' We need to verify that setup was successful.
      If Not IsLanraFenetupCompleted(nNumTests, nNumFailed) Then Exit Sub

      nNumTests += 1
      Try
        Log("Start TestOmniScanAddStartListForm test.")
        ' Instantiate one StartListForm per lists.
        ' For each folder
        For nFolderLoop = 0 To goSymbolListManager.Folders.Count - 1
          ' For each list in every folder
          nEndListLoop = goSymbolListManager.Folders(nFolderLoop).Lists.Count - 1
          ' Math.Min keeps just index 0 for a smoke test: 5 lists gives 0, and an empty folder
          ' stays at -1, so its loop does not run.
          If Not bFullTest Then nEndListLoop = Math.Min(nEndListLoop, 0) ' smoketest just use first list.
          For nListLoop = 0 To nEndListLoop
            ' Instantiate the StartListForm
            oListForm = New frmSelectSymbolList
            ' The test passes if construction and Initialize raise no exception. The form is
            ' disposed right after without being shown.
            Try
              oListForm.Initialize(goSymbolListManager.Folders, goSymbolListManager.Folders(nFolderLoop).Lists(nListLoop))
            Finally
              ' ==== Clean up all objects and test it. ====
              oListForm.Dispose()
            End Try

          Next nListLoop
        Next nFolderLoop
      Catch ex As Exception
        Log("Start TestOmniScanAddStartListForm test.")
        ' Same rule as setup: a failure is rethrown only when bErrorOnFailure is True.
        nNumFailed += 1
        If bErrorOnFailure Then
          Throw New Exception("TestOmniScanAddStartListForm Failed: " & ex.Message)
        End If
      Finally
        Log("Completed TestOmniScanAddStartListForm test.")
      End Try
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFunctName)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFunctName, False)
    End Try
  End Sub
#End Region
End Class
