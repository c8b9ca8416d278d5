' Small stand-in for the Infragistics.Excel library (which can't be had here), written over NPOI's
' HSSFWorkbook (.xls); not the real one.

Namespace Infragistics.Excel

    Public Class Workbook
        Friend ReadOnly Book As HSSFWorkbook
        Private ReadOnly _styles As New Dictionary(Of String, ICellStyle)
        Public ReadOnly Property Worksheets As WorksheetCollection

        Public Sub New()
            Me.New(New HSSFWorkbook())
        End Sub

        Private Sub New(book As HSSFWorkbook)
            Me.Book = book
            Worksheets = New WorksheetCollection(Me)
        End Sub

        ''' <summary>
        ''' Only the .xls (BIFF) format is read here, and Save always writes it whatever the file
        ''' name; Infragistics.Excel also reads and writes .xlsx workbooks.
        ''' </summary>
        Public Shared Function Load(fileName As String) As Workbook
            Using fs As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
                Return New Workbook(New HSSFWorkbook(fs))
            End Using
        End Function

        Public Sub Save(fileName As String)
            Using fs As New IO.FileStream(fileName, IO.FileMode.Create, IO.FileAccess.Write)
                Book.Write(fs)
            End Using
        End Sub

        ' One shared cell style per combination (an .xls file holds only about 4000 styles).
        Friend Function GetStyle(format As String, fore As Color, bold As Boolean, size As Single) As ICellStyle
            Dim key = String.Join("|", format, fore.ToArgb(), bold, size)
            Dim st As ICellStyle = Nothing
            If _styles.TryGetValue(key, st) Then Return st
            st = Book.CreateCellStyle()
            If Not String.IsNullOrEmpty(format) Then st.DataFormat = Book.CreateDataFormat().GetFormat(format)
            If Not fore.IsEmpty OrElse bold OrElse size > 0 Then
                Dim f = Book.CreateFont()
                If Not fore.IsEmpty Then f.Color = Book.GetCustomPalette().FindSimilarColor(fore.R, fore.G, fore.B).Indexed
                f.IsBold = bold
                If size > 0 Then f.FontHeightInPoints = size
                st.SetFont(f)
            End If
            _styles(key) = st
            Return st
        End Function
    End Class

    Public Class WorksheetCollection
        Private ReadOnly _book As Workbook

        Friend Sub New(book As Workbook)
            _book = book
        End Sub

        Default Public ReadOnly Property Item(name As String) As Worksheet
            Get
                Dim s = _book.Book.GetSheet(name)
                If s Is Nothing Then Throw New KeyNotFoundException("No worksheet named '" & name & "'.")
                Return New Worksheet(_book, s)
            End Get
        End Property

        Public Function Add(name As String) As Worksheet
            Return New Worksheet(_book, _book.Book.CreateSheet(name))
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Book As Workbook
        Friend ReadOnly Sheet As ISheet
        Public ReadOnly Property Rows As WorksheetRowCollection

        Friend Sub New(book As Workbook, sheet As ISheet)
            Me.Book = book
            Me.Sheet = sheet
            Rows = New WorksheetRowCollection(Me)
        End Sub
    End Class

    Public Class WorksheetRowCollection
        Private ReadOnly _sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            _sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As WorksheetRow
            Get
                Return New WorksheetRow(_sheet, index)
            End Get
        End Property
    End Class

    Public Class WorksheetRow
        Public ReadOnly Property Cells As WorksheetCellCollection

        Friend Sub New(sheet As Worksheet, index As Integer)
            Cells = New WorksheetCellCollection(sheet, index)
        End Sub
    End Class

    Public Class WorksheetCellCollection
        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _row As Integer

        Friend Sub New(sheet As Worksheet, row As Integer)
            _sheet = sheet
            _row = row
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As WorksheetCell
            Get
                Return New WorksheetCell(_sheet, _row, index)
            End Get
        End Property
    End Class

    Public Class WorksheetCell
        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _row, _col As Integer

        Friend Sub New(sheet As Worksheet, row As Integer, col As Integer)
            _sheet = sheet
            _row = row
            _col = col
        End Sub

        Public Property Value As Object
            Get
                Dim r = _sheet.Sheet.GetRow(_row)
                Dim c = If(r Is Nothing, Nothing, r.GetCell(_col))
                If c Is Nothing Then Return Nothing
                Dim t = c.CellType
                If t = CellType.Formula Then t = c.CachedFormulaResultType
                Select Case t
                    Case CellType.String
                        Return c.StringCellValue
                    Case CellType.Numeric
                        If DateUtil.IsCellDateFormatted(c) Then Return c.DateCellValue
                        Return c.NumericCellValue
                    Case CellType.Boolean
                        Return c.BooleanCellValue
                    Case Else
                        Return Nothing
                End Select
            End Get
            Set(value As Object)
                SetValue(value, Nothing, Color.Empty, False, 0)
            End Set
        End Property

        ' Writes the value and, when any is given, a style: number format (numbers and dates only),
        ' font colour, bold and font size.
        Friend Sub SetValue(value As Object, format As String, fore As Color, bold As Boolean, size As Single)
            Dim isNull = value Is Nothing OrElse TypeOf value Is DBNull
            Dim code = If(isNull, TypeCode.Empty, Type.GetTypeCode(value.GetType()))
            Dim isNumber = code >= TypeCode.SByte AndAlso code <= TypeCode.Decimal
            If Not isNumber AndAlso code <> TypeCode.DateTime Then format = Nothing
            Dim styled = Not String.IsNullOrEmpty(format) OrElse Not fore.IsEmpty OrElse bold OrElse size > 0
            Dim r = _sheet.Sheet.GetRow(_row)
            Dim c = If(r Is Nothing, Nothing, r.GetCell(_col))
            If isNull AndAlso Not styled Then
                If c IsNot Nothing Then r.RemoveCell(c)
                Return
            End If
            If r Is Nothing Then r = _sheet.Sheet.CreateRow(_row)
            If c Is Nothing Then c = r.CreateCell(_col)
            If isNumber Then
                c.SetCellValue(Convert.ToDouble(value))
            ElseIf code = TypeCode.DateTime Then
                c.SetCellValue(CDate(value))
                If Not styled AndAlso Not DateUtil.IsCellDateFormatted(c) Then format = "m/d/yy h:mm" : styled = True
            ElseIf code = TypeCode.Boolean Then
                c.SetCellValue(CBool(value))
            ElseIf isNull Then
                c.SetCellType(CellType.Blank)
            Else
                c.SetCellValue(value.ToString())
            End If
            If styled Then c.CellStyle = _sheet.Book.GetStyle(format, fore, bold, size)
        End Sub
    End Class

End Namespace
