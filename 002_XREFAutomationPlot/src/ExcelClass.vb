' Loads every worksheet of an .xlsx file into a DataSet and offers a hashtable-backed key/value
' map with typed getters. ReadAsDataTable walks the workbook's sheets in order and builds one
' DataTable per sheet. The sheet's first row supplies the column names. Every row, the header
' included, is then copied in, and the header copy is dropped at the end. GetColumnIndex places
' each cell in its column, and GetCellValue turns each cell into text. DataMap and DataMap(Of T)
' wrap a Hashtable, ignoring duplicate adds and returning the type's default for missing keys.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports iutility
Public Class ExcelClass_Plugin


    ''' <summary>
    ''' Returns one table per sheet, in workbook order, with every value as text. A sheet with no
    ''' rows throws at ElementAt(0), and duplicate header texts make Columns.Add throw.
    ''' </summary>
    Public Shared Function ReadAsDataTable(ByVal fileName As String) As DataSet
        Dim ds As New DataSet()
        Using spreadsheetDoc As SpreadsheetDocument = SpreadsheetDocument.Open(fileName, False)
            Dim sheetList As IEnumerable(Of Sheet) = spreadsheetDoc.WorkbookPart.Workbook.GetFirstChild(Of Sheets)().Elements(Of Sheet)()
            For Each currentSheet As Sheet In sheetList
                Dim dt As DataTable = New DataTable()
                Dim relationshipId As String = currentSheet.Id.Value
                ' The sheet element holds only a relationship id, and the worksheet part is
                ' resolved through it.
                Dim wsPart As WorksheetPart = CType(spreadsheetDoc.WorkbookPart.GetPartById(relationshipId), WorksheetPart)
                Dim currentWorksheet As Worksheet = wsPart.Worksheet
                Dim currentSheetData As SheetData = currentWorksheet.GetFirstChild(Of SheetData)()
                Dim rows As IEnumerable(Of Row) = currentSheetData.Descendants(Of Row)()

                ' Header cells are added in file order, so a gap in the header row shifts later
                ' column positions against the letters used by GetColumnIndex.
                For Each headerCell As Cell In rows.ElementAt(0)
                    dt.Columns.Add(GetCellValue(spreadsheetDoc, headerCell))
                Next
                For Each currentRow As Row In rows
                    Dim newRow As DataRow = dt.NewRow()
                    ' Each cell goes in the column named by its reference ("C7" is the third), as
                    ' Excel leaves empty cells out of the file. A cell without a reference follows
                    ' the one before it. A cell past the header row's columns throws.
                    Dim i As Integer = -1
                    For Each currentCell As Cell In currentRow.Descendants(Of Cell)()
                        i = If(currentCell.CellReference Is Nothing, i + 1, GetColumnIndex(currentCell.CellReference.Value))
                        newRow(i) = GetCellValue(spreadsheetDoc, currentCell)
                    Next
                    dt.Rows.Add(newRow)
                Next
                ' The header row was copied in as a data row by the loop above, and it is removed
                ' here so only data rows remain.
                dt.Rows.RemoveAt(0)
                ds.Tables.Add(dt)
            Next
        End Using
        Return ds
    End Function

    ''' <summary>
    ''' Reads the leading letters as a base-26 number with A = 1 and returns it zero-based. For
    ''' example, "C7" gives 3 - 1 = 2 and "AA3" gives 1*26 + 1 - 1 = 26. A reference with no leading
    ''' letter gives -1.
    ''' </summary>
    Private Shared Function GetColumnIndex(ByVal cellReference As String) As Integer
        Dim index As Integer = 0
        For Each letter As Char In cellReference
            If Not Char.IsLetter(letter) Then Exit For
            index = index * 26 + AscW(Char.ToUpper(letter)) - AscW("A"c) + 1
        Next
        Return index - 1
    End Function

    ''' <summary>
    ''' Shared-string cells store an index into the workbook's string table, and that entry's text
    ''' is returned. All other cells return their raw stored text, so numbers and dates arrive
    ''' unformatted. A cell with no value gives String.Empty.
    ''' </summary>
    Private Shared Function GetCellValue(ByVal document As SpreadsheetDocument, ByVal sourceCell As Cell) As String
        Dim stringTablePart As SharedStringTablePart = document.WorkbookPart.SharedStringTablePart
        If sourceCell.CellValue IsNot Nothing Then
            Dim value As String = sourceCell.CellValue.InnerXml
            If sourceCell.DataType IsNot Nothing AndAlso sourceCell.DataType.Value = CellValues.SharedString Then
                ' For example, a cell whose value is "4" returns the text of the fifth
                ' shared-string entry.
                Return stringTablePart.SharedStringTable.ChildElements.Item(Integer.Parse(value)).InnerText
            Else
                Return value
            End If
        End If
        Return String.Empty
    End Function
    Public Shared mappingkeys As New DataMap

End Class

Namespace RAP
    ''' <summary>
    ''' Untyped map. Keys follow Hashtable equality, a Nothing key makes the underlying calls throw,
    ''' and enumeration order is not defined.
    ''' </summary>
    Public Class DataMap
        Private m_data As Hashtable

        Public Sub New()
            m_data = New Hashtable
        End Sub

        ''' <summary>
        ''' Copies one row into the map, keyed by column name. DataTable column names are unique, so
        ''' Add cannot meet a duplicate here.
        ''' </summary>
        Public Sub New(ByVal dr As DataRow)
            m_data = New Hashtable
            For i As Integer = 0 To dr.Table.Columns.Count - 1
                m_data.Add(dr.Table.Columns.Item(i).ColumnName, dr.ItemArray.GetValue(i))
            Next
        End Sub

        ''' <summary>
        ''' A second Add for an existing key is ignored, and the first value is kept. Use the Item
        ''' setter to overwrite.
        ''' </summary>
        Public Sub Add(ByVal akey As Object, ByVal avalue As Object)
            If Not Me.Contains(akey) Then
                m_data.Add(akey, avalue)
            End If
        End Sub

        Public Sub Remove(ByVal akey As Object)
            If Me.Contains(akey) Then
                m_data.Remove(akey)
            End If
        End Sub

        Public Function Count() As Integer
            Return m_data.Count
        End Function

        Public Sub Clear()
            m_data.Clear()
        End Sub

        Public Function Contains(ByVal akey As Object) As Boolean
            Return m_data.ContainsKey(akey)
        End Function
        Public Function GetValues() As ICollection
            Return m_data.Values
        End Function
        Public Function GetKeys() As ICollection
            Return m_data.Keys
        End Function

        ''' <summary>
        ''' A missing key gives 0, but a present value that does not parse throws. The same holds
        ''' for GetBool (False) and GetDouble (0.0).
        ''' </summary>
        Public Function GetInt(ByVal akey As Object) As Integer
            Dim ret As Integer
            If Me.Contains(akey) Then
                ret = Int32.Parse(m_data.Item(akey).ToString)
            End If
            Return ret
        End Function
        Public Function GetBool(ByVal akey As Object) As Boolean
            Dim ret As Boolean
            If Me.Contains(akey) Then
                ret = Boolean.Parse(m_data.Item(akey).ToString)
            End If
            Return ret
        End Function
        ''' <summary>
        ''' A missing key returns Nothing, not an empty string.
        ''' </summary>
        Public Function GetString(ByVal akey As Object) As String
            Dim ret As String
            If Me.Contains(akey) Then
                ret = m_data.Item(akey).ToString
            End If
            Return ret
        End Function

        Public Function GetDouble(ByVal akey As Object) As Double
            Dim ret As Double
            If Me.Contains(akey) Then
                ret = Double.Parse(m_data.Item(akey).ToString)
            End If
            Return ret
        End Function
        ''' <summary>
        ''' The value is unboxed or cast directly, so a stored "5" string does not become an Integer
        ''' 5 and instead throws.
        ''' </summary>
        Public Function GetObject(Of T)(ByVal akey As Object) As T
            Dim ret As T
            If Me.Contains(akey) Then
                ret = DirectCast(m_data.Item(akey), T)
            End If
            Return ret
        End Function
        Default Public Property Item(ByVal akey As Object) As Object
            Get
                Dim ret As Object
                If Me.Contains(akey) Then
                    ret = m_data.Item(akey)
                End If
                Return ret
            End Get
            Set(ByVal aValue As Object)
                ' The setter adds the key when absent and replaces the value when present.
                m_data.Item(akey) = aValue
            End Set
        End Property

        ''' <summary>
        ''' The result lines up with asKey by position. A missing key leaves Nothing in its slot,
        ''' and an empty map returns all Nothing.
        ''' </summary>
        Public Function GetStrParamArray(ByVal asKey As String()) As String()
            Dim retStr(asKey.Length - 1) As String
            If Me.Count <> 0 Then
                For i As Integer = 0 To asKey.Length - 1
                    If Me.Contains(asKey(i)) Then
                        retStr(i) = Me.GetString(asKey(i))
                    End If
                Next
            End If
            Return retStr
        End Function

        ''' <summary>
        ''' A missing key and a key stored with Nothing both give True, because the Hashtable
        ''' indexer returns Nothing for absent keys.
        ''' </summary>
        Public Function IsEmpty(ByVal akey As Object) As Boolean
            If Me.m_data.Item(akey) Is Nothing Then
                Return True
            Else
                Return False
            End If

        End Function
        ''' <summary>
        ''' Copies the values in Hashtable order. CopyTo throws if any value cannot be stored as T.
        ''' </summary>
        Public Function ToArray(Of T)() As T()

            Dim arr(0 To GetValues.Count - 1) As T
            GetValues.CopyTo(arr, 0)
            ToArray = arr

        End Function

    End Class

    ''' <summary>
    ''' Same map with values typed as T. The keys are still untyped objects.
    ''' </summary>
    Public Class DataMap(Of T)
        Private m_data As Hashtable

        Public Sub New()
            m_data = New Hashtable
        End Sub

        Public Sub New(ByVal dr As DataRow)
            m_data = New Hashtable
            For i As Integer = 0 To dr.Table.Columns.Count - 1
                ' Contains is asked about the integer position, while entries are keyed by column
                ' name.
                If Not Me.Contains(i) Then
                    m_data.Add(dr.Table.Columns.Item(i).ColumnName, dr.ItemArray.GetValue(i))
                End If
            Next
        End Sub

        Public Sub Add(ByVal akey As Object, ByVal avalue As T)
            If Not Me.Contains(akey) Then
                m_data.Add(akey, avalue)
            End If
        End Sub

        Public Sub Remove(ByVal akey As Object)
            If Me.Contains(akey) Then
                m_data.Remove(akey)
            End If
        End Sub

        Public Function Count() As Integer
            Return m_data.Count
        End Function


        Public Function Contains(ByVal akey As Object) As Boolean
            Return m_data.ContainsKey(akey)
        End Function
        Public Function GetValues() As ICollection
            Return m_data.Values
        End Function
        Public Function GetKeys() As ICollection
            Return m_data.Keys
        End Function

        Public Function GetObject(ByVal akey As Object) As T
            Dim ret As T
            If Me.Contains(akey) Then
                ret = DirectCast(m_data.Item(akey), T)
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Here the indexer key is declared as type T, the same type as the values.
        ''' </summary>
        Default Public Property Item(ByVal akey As T) As T
            Get
                Dim ret As T
                If Me.Contains(akey) Then
                    ret = CType(m_data.Item(akey), T)
                End If
                Return ret
            End Get
            Set(ByVal aValue As T)
                m_data.Item(akey) = aValue
            End Set
        End Property


        Public Function IsEmpty(ByVal akey As Object) As Boolean
            If Me.m_data.Item(akey) Is Nothing Then
                Return True
            Else
                Return False
            End If

        End Function
    End Class
End Namespace
