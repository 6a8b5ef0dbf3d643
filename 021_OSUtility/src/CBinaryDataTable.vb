' Wraps a DataTable so it can be serialized in a custom layout. GetObjectData flattens the table
' into three ArrayLists holding the column names, the column type names and one value array per
' row. The protected serialization constructor builds a new DataTable from these lists.
' Deserialize reads such a payload from a stream with a BinaryFormatter whose binder is
' CDeserializationBinder, then casts the result to this class. Only columns and row values are
' written, so the table name and other settings are not carried across.
Imports System.Security.Permissions
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Runtime.Remoting
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError

<Serializable()> _
Public Class CBinaryDataTable
Implements ISerializable

''' <summary>
''' The wrapped table. After deserialization this is a new table built by the constructor below.
''' </summary>
Private moDataTable As DataTable

   Public Sub New(ByVal oDataTable As DataTable)
      moDataTable = oDataTable
   End Sub

   ''' <summary>
   ''' Rebuilds the table from the column names, column types and row values GetObjectData wrote.
   ''' </summary>
   Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
      ' These keys must match exactly those written in GetObjectData.
      Dim axColNames As ArrayList = DirectCast(oData.GetValue("ColNames", GetType(ArrayList)), ArrayList)
      Dim axColTypes As ArrayList = DirectCast(oData.GetValue("ColTypes", GetType(ArrayList)), ArrayList)
      Dim axDataRows As ArrayList = DirectCast(oData.GetValue("DataRows", GetType(ArrayList)), ArrayList)

      moDataTable = New DataTable
      For i As Integer = 0 To axColNames.Count - 1
         ' Type.GetType receives only the full type name, with no assembly name. It therefore
         ' resolves types from mscorlib or the calling assembly, which covers common column types
         ' such as System.String and System.Int32.
         moDataTable.Columns.Add(CStr(axColNames(i)), Type.GetType(CStr(axColTypes(i))))
      Next
      For Each aoValues As Object() In axDataRows
         ' Rows.Add assigns array items by position. Values line up with the columns because both
         ' were written in the same column order.
         moDataTable.Rows.Add(aoValues)
      Next
   End Sub

   Public ReadOnly Property DataTable() As DataTable
   Get
      Dim sNativeError As String = String.Empty

      Try
         Return moDataTable
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
      End Try
   End Get
   End Property

   <SecurityPermissionAttribute(SecurityAction.Demand, SerializationFormatter:=True)> _
   Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
   Dim axColNames As ArrayList = New ArrayList
   Dim axColTypes As ArrayList = New ArrayList
   Dim axDataRows As ArrayList = New ArrayList
   Dim oColumn As DataColumn
   Dim oRow As DataRow

      For Each oColumn In moDataTable.Columns
         axColNames.Add(oColumn.ColumnName)
         axColTypes.Add(oColumn.DataType.FullName)
      Next

      For Each oRow In moDataTable.Rows
         ' ItemArray returns each row's values in column order, which is the form the constructor
         ' passes to Rows.Add.
         axDataRows.Add(oRow.ItemArray)
      Next
      oData.AddValue("ColNames", axColNames)
      oData.AddValue("ColTypes", axColTypes)
      oData.AddValue("DataRows", axDataRows)

   End Sub

   ''' <summary>
   ''' Reads from the stream's current position. A payload whose root object is not a
   ''' CBinaryDataTable fails the cast and reaches the filtered handler.
   ''' </summary>
   Public Shared Function Deserialize(ByRef oStream As System.IO.Stream) As CBinaryDataTable
   Dim sNativeError As String = String.Empty

      Try
         Dim oFormatter As BinaryFormatter = New BinaryFormatter

         oFormatter.Binder = New CDeserializationBinder
         Return DirectCast(oFormatter.Deserialize(oStream), CBinaryDataTable)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
      End Try

   End Function

End Class
