' Averages tuning metrics of the population and backs up, restores and deletes copies of the
' algorithm's tables in the Jet 4.0 database file at msPath, with table names built from msName.
' BackupTables copies the live genes, long and short grid, and numbered long and short rules
' tables to tables ending in _Copy. RestoreTables rebuilds the live tables and refills them from
' those copies, and DeleteBackupTables drops the copies. All three go through CopyTable and
' DeleteTable, which open their own connection for each call unless they are handed one.
' RestoreTables runs only when BackupTableExists finds a copy, and it refreshes the gene counts
' that the rules tables are created with. TypeGALookup holds limit settings, each paired with a
' Boolean field.
Option Explicit On

Imports System.Data.OleDb
Imports OSGeneticAlgorithmSolver.OSGAConstants
Imports OSGeneticAlgorithmSolver.OSGAGlobals
Imports OSGeneticAlgorithmSolver.OSGADB
Imports OSUtility
Imports OSUtility.OSUtility
Imports OSUtility.CString
Imports OSUtility.CIni
Imports OSUtility.CFileSystem
Imports OSUtility.modCrypto
Imports System.Reflection.Assembly
Imports OSUtility.CADOConnection
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports EldeLin

Partial Public Class CGeneticAlgorithm
   Implements ISerializable

   ''' <summary>
   ''' Returns a smoothed hit count for the population member at mnTuning_PopulationIndex. The raw
   ''' sample is the value left in nHits when TuningCalcTopHits returns True; otherwise it is the
   ''' member's stored Hits.
   ''' </summary>
   Public Function AvgPopulationHits(oDataSetTrain As CGADataSet) As Single
      ' A Static local in an instance method keeps its value between calls on the same object, so
      ' fHitsSMA carries the running average from one call to the next.
      Static fHitsSMA As Single
      Dim nHits As Integer
      Dim sSource As String = String.Empty
      Try
         Dim nReturn As Single
         If TuningCalcTopHits(Me.matPopulation, Me.mnTuning_PopulationIndex, oDataSetTrain, nHits) Then
            nReturn = nHits
         Else
            nReturn = Me.matPopulation(Me.mnTuning_PopulationIndex).Hits
         End If
         ' A zero average counts as unseeded, so the first sample becomes the average instead of
         ' being pulled toward 0. The average is also reseeded whenever it has decayed to exactly
         ' 0.
         If fHitsSMA = 0 Then fHitsSMA = nReturn
         ' With a smoothing factor of 0.05, each call moves the average 5% of the way toward the
         ' new sample. Example: an average of 40 and a sample of 60 give 40*0.95 + 60*0.05 = 38 +
         ' 3 = 41.
         fHitsSMA = fHitsSMA * 0.95F + nReturn * (1 - 0.95F)
         Return fHitsSMA
      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
         Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
      End Try
   End Function
   ''' <summary>
   ''' Applies the same smoothing as AvgPopulationHits to the tuning member's Profit, narrowed to
   ''' Single with CSng. It keeps its own Static average for each object.
   ''' </summary>
   Public Function AvgPopulationPPT() As Single
      Static fPPTSMA As Single
      Dim sSource As String = String.Empty
      Try
         Dim nReturn As Single = CSng(Me.matPopulation(Me.mnTuning_PopulationIndex).Profit)
         If fPPTSMA = 0 Then fPPTSMA = nReturn
         fPPTSMA = fPPTSMA * 0.95F + nReturn * (1 - 0.95F)
         Return fPPTSMA
      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
         Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
      End Try
   End Function
   ''' <summary>
   ''' Applies the same smoothing to the tuning member's Uniqueness. If that value is 0 on the first
   ''' call, the average stays 0 and unseeded until a nonzero sample arrives.
   ''' </summary>
   Public Function AvgPopulationUniqueness() As Single
      Static fUniquenessSMA As Single
      Dim sSource As String = String.Empty
      Try
         Dim nReturn As Single = Me.matPopulation(Me.mnTuning_PopulationIndex).Uniqueness
         If fUniquenessSMA = 0 Then fUniquenessSMA = nReturn
         fUniquenessSMA = fUniquenessSMA * 0.95F + nReturn * (1 - 0.95F)
         Return fUniquenessSMA
      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
         Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns True when at least one backup exists: the genes copy, either grid copy, or the
   ''' unnumbered long or short rules copy. Numbered rules copies are not checked, and OrElse stops
   ''' at the first table found. After a filtered exception it logs the error and returns False.
   ''' </summary>
   Public Function BackupTableExists() As Boolean
      Dim sSource As String = String.Empty
      Try

         ' Opens a Jet 4.0 OLE DB connection to the file in msPath with Mode=Share Deny None.
         ' Every method here builds this same connection string.
         Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oConn.Open()
            BackupTableExists = oConn.TableExists(msName & "_GAGenes_Copy") OrElse oConn.TableExists(msName & "_Grid-L_Copy") OrElse oConn.TableExists(msName & "_Grid-S_Copy") OrElse oConn.TableExists(msName & "_Rules-L_Copy") OrElse oConn.TableExists(msName & "_Rules-S_Copy")
         End Using

      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
         Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
      End Try
   End Function
   ''' <summary>
   ''' Copies the selected groups of live tables to their _Copy tables over one open connection.
   ''' Because bForceOverwrite is True, each copy replaces any earlier copy.
   ''' </summary>
   Public Sub BackupTables(bGenes As Boolean, bGrid As Boolean, bRules As Boolean)
      Dim sSource As String = String.Empty
      Try

         Dim nRole As Integer, bFound As Boolean
         Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            oConn.Open()
            If bGenes Then Call CopyTable(oConn, msName & CGeneticAlgorithm.GENES_TABLE, msName & "_GAGenes_Copy", True)
            ' The colon puts both grid copies under the single-line If, so neither runs when bGrid
            ' is False.
            If bGrid Then Call CopyTable(oConn, msName & CGeneticAlgorithm.LONG_GRID_TABLE, msName & "_Grid-L_Copy", True) : Call CopyTable(oConn, msName & CGeneticAlgorithm.SHORT_GRID_TABLE, msName & "_Grid-S_Copy", True)
            If bRules Then
               ' Rules tables are numbered by role: role 1 has no suffix, role 2 adds "2", and so
               ' on. The loop copies each table until the first missing source, which leaves nRole
               ' one past that missing index.
               nRole = 1
               Do
                  bFound = CopyTable(oConn, msName & CGeneticAlgorithm.LONG_RULES_TABLE & If(nRole > 1, nRole.ToString(), ""), msName & CGeneticAlgorithm.LONG_RULES_TABLE & If(nRole > 1, nRole.ToString(), "") & "_Copy", True)
                  nRole = nRole + 1
               Loop While bFound
               ' Steps back to the first index with no source, then drops copies from there upward
               ' so that copies left by an earlier backup with more roles do not remain. Example:
               ' with sources for roles 1 and 2, the copy loop ends at nRole 4, this sets it to 3,
               ' and copies 3, 4 and onward are dropped until one is not found.
               nRole = nRole - 1
               ' DeleteTable opens its own connection while oConn is still open. It returns False
               ' at the first missing copy, which ends the loop.
               While DeleteTable(msName & CGeneticAlgorithm.LONG_RULES_TABLE & If(nRole > 1, nRole.ToString(), "") & "_Copy")
                  nRole = nRole + 1
               End While
               nRole = 1
               ' Repeats the copy-then-prune sequence for the short rules tables.
               Do
                  bFound = CopyTable(oConn, msName & CGeneticAlgorithm.SHORT_RULES_TABLE & If(nRole > 1, nRole.ToString(), ""), msName & CGeneticAlgorithm.SHORT_RULES_TABLE & If(nRole > 1, nRole.ToString(), "") & "_Copy", True)
                  nRole = nRole + 1
               Loop While bFound
               nRole = nRole - 1
               While DeleteTable(msName & CGeneticAlgorithm.SHORT_RULES_TABLE & If(nRole > 1, nRole.ToString(), "") & "_Copy")
                  nRole = nRole + 1
               End While
            End If
            oConn.Close()
         End Using

      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
         Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
      End Try
   End Sub
   ''' <summary>
   ''' Rebuilds the selected live tables from their _Copy tables and does nothing unless
   ''' BackupTableExists finds a copy. Gene counts are read from the database after the genes step
   ''' and then used to size the rules tables.
   ''' </summary>
   Public Sub RestoreTables(bGenes As Boolean, bGrid As Boolean, bRules As Boolean)
      Dim sSource As String = String.Empty
      Try

         If Not BackupTableExists() Then Exit Sub
         Dim sSQL As String, nRole As Integer, bLongTerm As Boolean, bShortTerm As Boolean, bExtendRules As Boolean
         Dim bFound As Boolean
         Dim nNumLongGenes As Integer, nNumShortGenes As Integer

         Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oConn.Open()
            ' The live genes table is dropped and recreated by CreateGAGenesTable before the copy.
            ' Since CopyTable is called with bForceOverwrite False, the rows go into the new table
            ' through INSERT INTO instead of replacing it through SELECT INTO.
            If bGenes AndAlso oConn.TableExists(msName & "_GAGenes_Copy") Then
               sSQL = "DROP TABLE [" & modDBUtils.SQLFixup(msName & CGeneticAlgorithm.GENES_TABLE) & "]"
               Call oConn.ExecuteNonQuery(sSQL)
               Call CreateGAGenesTable(oConn, msName, CGeneticAlgorithm.GENES_TABLE, True)
               Call CopyTable(oConn, msName & "_GAGenes_Copy", msName & CGeneticAlgorithm.GENES_TABLE, False)
            End If
            ' This runs whether or not genes were restored. It refreshes mnNumGenes and the
            ' NoOfGenes value saved through CIni from the genes now in the database, then reads
            ' the long and short counts that CreateRulesTable needs below.
            mnNumGenes = CShort(GetNumGenes(oConn, True, True))
            Using oIni As New CIni(msPath, msName)
               oIni.SaveData("GASettings", "NoOfGenes", CInt(mnNumGenes))
            End Using
            nNumLongGenes = GetNumGenes(oConn, True, False)
            nNumShortGenes = GetNumGenes(oConn, False, True)
            ' The connection is closed before the grid and rules steps, which use the CopyTable
            ' overload that opens its own connection.
            oConn.Close()
         End Using
         If bGrid Then
            ' Each grid table is dropped, recreated and refilled only when CheckGridTable returns
            ' True for that side. If the matching _Copy table is absent, CopyTable does nothing
            ' and the table stays as CreateGridTable left it.
            If CheckGridTable(True) Then
               Call DeleteGridTable(True)
               Call CreateGridTable(True)
               Call CopyTable(msName & "_Grid-L_Copy", msName & LONG_GRID_TABLE, False)
            End If
            If CheckGridTable(False) Then
               Call DeleteGridTable(False)
               Call CreateGridTable(False)
               Call CopyTable(msName & "_Grid-S_Copy", msName & SHORT_GRID_TABLE, False)
            End If
         End If
         If bRules Then
            ' CheckKBs sets bLongTerm and bShortTerm, which decide which sides of the rules tables
            ' are rebuilt.
            CheckKBs(bLongTerm, bShortTerm, bExtendRules)
            If bLongTerm Then
               ' CreateRulesTable receives the long gene count read earlier. Copies are then
               ' restored by role until the first missing copy. A live table that already exists
               ' gets the rows appended, and a missing one is created from the copy with SELECT
               ' INTO.
               Call CreateRulesTable(True, nNumLongGenes, True)
               nRole = 1
               Do
                  bFound = CopyTable(msName & LONG_RULES_TABLE & If(nRole > 1, nRole.ToString(), "") & "_Copy", msName & LONG_RULES_TABLE & If(nRole > 1, nRole.ToString(), ""), False)
                  nRole = nRole + 1
               Loop While bFound
            End If
            If bShortTerm Then
               ' Repeats the rules rebuild for the short side, sized by nNumShortGenes.
               Call CreateRulesTable(False, nNumShortGenes, True)
               nRole = 1
               Do
                  bFound = CopyTable(msName & SHORT_RULES_TABLE & If(nRole > 1, nRole.ToString(), "") & "_Copy", msName & SHORT_RULES_TABLE & If(nRole > 1, nRole.ToString(), ""), False)
                  nRole = nRole + 1
               Loop While bFound
            End If
         End If

      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
         Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
      End Try
   End Sub
   ''' <summary>
   ''' Drops the selected _Copy tables, with each DeleteTable call opening its own connection. The
   ''' rules loops stop at the first role number that has no copy, so copies numbered above a gap
   ''' remain.
   ''' </summary>
   Public Sub DeleteBackupTables(bGenes As Boolean, bGrid As Boolean, bRules As Boolean)
      Dim sSource As String = String.Empty
      Try

         If bGenes Then Call DeleteTable(msName & "_GAGenes_Copy")
         If bGrid Then Call DeleteTable(msName & "_Grid-L_Copy") : Call DeleteTable(msName & "_Grid-S_Copy")
         If bRules Then
            Dim nRole As Integer = 1
            While DeleteTable(msName & CGeneticAlgorithm.LONG_RULES_TABLE & If(nRole > 1, nRole.ToString(), "") & "_Copy")
               nRole = nRole + 1
            End While
            nRole = 1
            While DeleteTable(msName & CGeneticAlgorithm.SHORT_RULES_TABLE & If(nRole > 1, nRole.ToString(), "") & "_Copy")
               nRole = nRole + 1
            End While
         End If

      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
         Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
      End Try
   End Sub
   ''' <summary>
   ''' This overload opens a connection of its own for a single copy and returns the result of the
   ''' overload that takes a connection.
   ''' </summary>
   Private Function CopyTable(sOldTable As String, sNewTable As String, bForceOverwrite As Boolean) As Boolean
      Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
         oConn.Open()
         CopyTable = CopyTable(oConn, sOldTable, sNewTable, bForceOverwrite)
         oConn.Close()
      End Using
   End Function
   ''' <summary>
   ''' Returns False and changes nothing when sOldTable is missing; otherwise it copies every row
   ''' and returns True. With bForceOverwrite, an existing sNewTable is dropped first so that SELECT
   ''' INTO builds a fresh table from the source. Without it, an existing target has the rows
   ''' appended and must accept the source's columns.
   ''' </summary>
   Private Function CopyTable(oConn As CADOConnection, sOldTable As String, sNewTable As String, bForceOverwrite As Boolean) As Boolean
      If oConn.TableExists(sOldTable) Then
         Dim sSQL As String
         If bForceOverwrite AndAlso oConn.TableExists(sNewTable) Then
            ' Names are wrapped in brackets after SQLFixup, so the SQL can take table names with
            ' hyphens, such as _Grid-L_Copy.
            sSQL = "DROP TABLE [" & modDBUtils.SQLFixup(sNewTable) & "]"
            Call oConn.ExecuteNonQuery(sSQL)
         End If
         If oConn.TableExists(sNewTable) Then
            sSQL = "INSERT INTO [" & modDBUtils.SQLFixup(sNewTable) & "] SELECT * FROM [" & modDBUtils.SQLFixup(sOldTable) & "]"
         Else
            sSQL = "SELECT * INTO [" & modDBUtils.SQLFixup(sNewTable) & "] FROM [" & modDBUtils.SQLFixup(sOldTable) & "]"
         End If
         Call oConn.ExecuteNonQuery(sSQL)
         Return True
      Else
         Return False
      End If
   End Function
   ''' <summary>
   ''' Returns True only when the table existed and was dropped, and callers use False to end their
   ''' role loops. The early Return skips Close, but leaving the Using block still disposes the
   ''' connection.
   ''' </summary>
   Private Function DeleteTable(sTable As String) As Boolean
      Dim sSQL As String
      Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
         oConn.Open()
         If oConn.TableExists(sTable) Then
            sSQL = "DROP TABLE [" & modDBUtils.SQLFixup(sTable) & "]"
            Call oConn.ExecuteNonQuery(sSQL)
            Return True
         End If
         oConn.Close()
      End Using
      Return False
   End Function

   Partial Public Structure TypeGALookup
      ''' <summary>
      ''' Each limit field has a Boolean partner with the same stem, such as bMinAPR with fMinAPR.
      ''' The properties below return only the numeric values.
      ''' </summary>
      Private bMinAPR As Boolean
      Private fMinAPR As Single
      Private bMinPPT As Boolean
      Private fMinPPT As Single
      Private bMinHitRate As Boolean
      Private fMinHitRate As Single
      Private bMinHits As Boolean
      Private nMinHits As Integer
      Private bMaxDeviation As Boolean
      Private fMaxDeviation As Single
      Private bMinSNR As Boolean
      Private fMinSNR As Single
      Private bMinWildersRisk As Boolean
      Private fMinWildersRisk As Single
      Private bMinExcursion As Boolean
      Private fMinExcursion As Single
      Private bMinBarsInTrade As Boolean
      Private fMinBarsInTrade As Single
      Private bMaxBarsInTrade As Boolean
      Private fMaxBarsInTrade As Single
      Private bMinNumActiveGenes As Boolean
      Private nMinNumActiveGenes As Integer
      Private bMaxNumActiveGenes As Boolean
      Private nMaxNumActiveGenes As Integer
      Private bMinUniqueness As Boolean
      Private fMinUniqueness As Single
      ''' <summary>
      ''' The remaining settings are bAutomaticAdjustment, nAutomaticMetric (typed by
      ''' CGeneticAlgorithm.enuGALookupType) and fDesiredSignals. Of these, only fDesiredSignals has
      ''' a property.
      ''' </summary>
      Private bAutomaticAdjustment As Boolean
      Private nAutomaticMetric As CGeneticAlgorithm.enuGALookupType
      Private fDesiredSignals As Single
      ''' <summary>
      ''' Each getter wraps a plain field read in the same filtered Try. If the filter accepted an
      ''' exception, the getter would return 0.
      ''' </summary>
      Public ReadOnly Property MinPPT() As Single
         Get
            Dim sSource As String = String.Empty
            Try
               Return fMinPPT
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      Public ReadOnly Property MinAPR() As Single
         Get
            Dim sSource As String = String.Empty
            Try
               Return fMinAPR
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      Public ReadOnly Property MinHits() As Integer
         Get
            Dim sSource As String = String.Empty
            Try
               Return nMinHits
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      Public ReadOnly Property MinUniqueness() As Single
         Get
            Dim sSource As String = String.Empty
            Try
               Return fMinUniqueness
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      ''' <summary>
      ''' MinHitRate and DesiredSignals are the only settable members. Because TypeGALookup is a
      ''' structure, setting them through a copy changes only that copy.
      ''' </summary>
      Public Property MinHitRate() As Single
         Get
            Dim sSource As String = String.Empty
            Try
               Return fMinHitRate
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
         Set(ByVal value As Single)
            fMinHitRate = value
         End Set
      End Property
      Public ReadOnly Property MaxDeviation() As Single
         Get
            Dim sSource As String = String.Empty
            Try
               Return fMaxDeviation
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      Public ReadOnly Property MinNumActiveGenes() As Integer
         Get
            Dim sSource As String = String.Empty
            Try
               Return nMinNumActiveGenes
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      Public ReadOnly Property MaxNumActiveGenes() As Integer
         Get
            Dim sSource As String = String.Empty
            Try
               Return nMaxNumActiveGenes
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      Public ReadOnly Property MinBarsInTrade() As Single
         Get
            Dim sSource As String = String.Empty
            Try
               Return fMinBarsInTrade
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      Public ReadOnly Property MaxBarsInTrade() As Single
         Get
            Dim sSource As String = String.Empty
            Try
               Return fMaxBarsInTrade
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      Public ReadOnly Property MinSNR() As Single
         Get
            Dim sSource As String = String.Empty
            Try
               Return fMinSNR
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      Public ReadOnly Property MinExcursion() As Single
         Get
            Dim sSource As String = String.Empty
            Try
               Return fMinExcursion
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      Public ReadOnly Property MinWildersRisk() As Single
         Get
            Dim sSource As String = String.Empty
            Try
               Return fMinWildersRisk
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
      End Property
      ''' <summary>
      ''' Stores the desired signal count as a Single, with no range check on the value set.
      ''' </summary>
      Public Property DesiredSignals() As Single
         Get
            Dim sSource As String = String.Empty
            Try
               Return fDesiredSignals
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
               Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
         End Get
         Set(value As Single)
            fDesiredSignals = value
         End Set
      End Property
   End Structure

End Class
