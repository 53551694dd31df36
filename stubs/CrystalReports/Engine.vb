' Stand-in for the Crystal Reports engine, a renderer that no registry serves. It reads a report
' layout in its own plain XML format and renders the report as plain text from what it was given:
'   <Report Name="...">
'     <Parameter Name="..."/>  <Formula Name="...">text</Formula>
'     <Table Name="..."><Field Name="..."/></Table>  <Group Field="name or @formula"/>
'     <Subreport Name="..."> the same entries </Subreport>
'   </Report>
' Only the members that the report framework calls are here.
Imports System.Collections.ObjectModel
Imports System.IO
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportAppServer.DataDefModel

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Implements IDisposable

        ''' <summary>Lines of the text rendering on one page.</summary>
        Friend Const LinesPerPage As Integer = 60

        Private _name As String
        Private _isLoaded As Boolean
        Private _data As Object
        Private _logon As String
        Private ReadOnly _parameters As New List(Of ParameterField)

        Public ReadOnly Property DataDefinition As New DataDefinition
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Subreports As New NamedItems(Of ReportDocument)(Function(r) r.Name)
        Public ReadOnly Property PrintOptions As New PrintOptions
        Public ReadOnly Property ExportOptions As New ExportOptions
        Public ReadOnly Property FormatEngine As FormatEngine
        Public Property RecordSelectionFormula As String

        Public Sub New()
            FormatEngine = New FormatEngine(Me)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>The report's parameters, then those of its subreports.</summary>
        Public ReadOnly Property ParameterFields As List(Of ParameterField)
            Get
                Return _parameters.Concat(Subreports.SelectMany(Function(s) s.ParameterFields)).ToList()
            End Get
        End Property

        Public ReadOnly Property IsLoaded As Boolean
            Get
                Return _isLoaded
            End Get
        End Property

        Public Sub Load(fileName As String)
            Read(XElement.Load(fileName), Path.GetFileNameWithoutExtension(fileName))
            _isLoaded = True
        End Sub

        Private Sub Read(layout As XElement, defaultName As String)
            _name = If(layout.@Name, defaultName)
            For Each p In layout.Elements("Parameter")
                _parameters.Add(New ParameterField With {.Name = p.@Name})
            Next
            For Each f In layout.Elements("Formula")
                DataDefinition.FormulaFields.Add(New FormulaFieldDefinition(f.@Name, f.Value))
            Next
            For Each t In layout.Elements("Table")
                Dim table As New Table(t.@Name)
                For Each f In t.Elements("Field")
                    table.Fields.Add(New DatabaseFieldDefinition(table.Name, f.@Name))
                Next
                Database.Tables.Add(table)
            Next
            For Each g In layout.Elements("Group")
                Dim fieldName As String = g.@Field
                DataDefinition.Groups.Add(New Group(If(fieldName.StartsWith("@"),
                    DataDefinition.FormulaFields(fieldName.Substring(1)),
                    Database.Tables.SelectMany(Function(t) t.Fields).First(Function(f) f.Name.Equals(fieldName, StringComparison.OrdinalIgnoreCase)))))
            Next
            For Each s In layout.Elements("Subreport")
                Dim subreport As New ReportDocument
                subreport.Read(s, s.@Name)
                Subreports.Add(subreport)
            Next
        End Sub

        Public Sub SetDataSource(data As IEnumerable)
            _data = data
        End Sub

        Public Sub SetDataSource(data As DataSet)
            _data = data
        End Sub

        Public Sub SetDatabaseLogon(user As String, password As String, server As String, database As String)
            ' In this stub the logon is only kept as text for the rendering, and no database is
            ' reached. The real engine applies these credentials to the report's table
            ' connections.
            _logon = String.Format("{0}@{1}/{2}", user, server, database)
        End Sub

        ''' <summary>An unknown parameter name throws, as the engine does.</summary>
        Public Sub SetParameterValue(name As String, value As Object)
            Dim field = _parameters.FirstOrDefault(Function(p) p.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
            If field Is Nothing Then Throw New EngineException("Invalid parameter field name: " & name)
            field.Value = value
        End Sub

        Public Sub SetParameterValue(name As String, value As Object, subreport As String)
            Subreports(subreport).SetParameterValue(name, value)
        End Sub

        ''' <summary>
        ''' The printer's stand-in: the rendering is appended, once per copy, to a file named after
        ''' the printer in the system's temp folder.
        ''' </summary>
        Public Sub PrintToPrinter(nCopies As Integer, collated As Boolean, startPageN As Integer, endPageN As Integer)
            If String.IsNullOrEmpty(PrintOptions.PrinterName) Then Throw New EngineException("No printer selected")
            Dim lines As IEnumerable(Of String) = RenderLines()
            ' Pages here are slices of LinesPerPage text lines, and collated is ignored, so each
            ' copy is appended whole.
            If startPageN > 0 Then lines = lines.Skip((startPageN - 1) * LinesPerPage).Take((Math.Max(startPageN, endPageN) - startPageN + 1) * LinesPerPage)
            Dim printer = Path.Combine(Path.GetTempPath(), String.Join("_", PrintOptions.PrinterName.Split(Path.GetInvalidFileNameChars())) & ".prn")
            For copy = 1 To nCopies
                File.AppendAllLines(printer, lines)
            Next
        End Sub

        ''' <summary>Writes the text rendering to the disk file, whatever the format.</summary>
        Public Sub Export()
            File.WriteAllLines(CType(ExportOptions.DestinationOptions, DiskFileDestinationOptions).DiskFileName, RenderLines())
        End Sub

        Public Sub Close()
            ' In this stub, Close only clears IsLoaded. The real Close also releases the loaded
            ' report's resources.
            _isLoaded = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>
        ''' The report's name, parameter values and formula texts, then the rows of its data source
        ''' in the order of its sort fields, then each subreport the same way.
        ''' </summary>
        Friend Function RenderLines() As List(Of String)
            Dim lines As New List(Of String) From {"Report " & Name}
            lines.AddRange(_parameters.Select(Function(p) String.Format("Parameter {0} = {1}", p.Name, p.Value)))
            lines.AddRange(DataDefinition.FormulaFields.Select(Function(f) String.Format("Formula {0} = {1}", f.Name, f.Text)))
            ' In this stub the selection formula is only listed as a line and rows are not
            ' filtered by it. The real engine prints only the records the formula selects.
            If Not String.IsNullOrEmpty(RecordSelectionFormula) Then lines.Add("Selection " & RecordSelectionFormula)
            If _logon IsNot Nothing Then lines.Add("Logon " & _logon)
            Dim rows = DataRows()
            ' In this stub the groups read from the layout are not applied, and rows are only
            ' ordered by the sort fields. The real engine breaks the report into groups with their
            ' own headers and footers.
            For Each sort In DataDefinition.SortFields.Cast(Of SortField)().Reverse()
                Dim key = sort.Field.Name
                Dim keyOf As Func(Of IDictionary(Of String, Object), Object) = Function(r) If(r.ContainsKey(key), r(key), Nothing)
                rows = If(sort.SortDirection = SortDirection.DescendingOrder, rows.OrderByDescending(keyOf), rows.OrderBy(keyOf)).ToList()
            Next
            lines.AddRange(rows.Select(Function(r) String.Join("; ", r.Select(Function(c) String.Format("{0}={1}", c.Key, c.Value)))))
            For Each subreport In Subreports
                lines.AddRange(subreport.RenderLines())
            Next
            Return lines
        End Function

        ''' <summary>Each object's public properties, or each DataRow's columns.</summary>
        Private Function DataRows() As List(Of IDictionary(Of String, Object))
            Dim dataSet = TryCast(_data, DataSet)
            If dataSet IsNot Nothing Then
                Return (From table In dataSet.Tables.Cast(Of DataTable)() From row In table.Rows.Cast(Of DataRow)()
                        Select CType(table.Columns.Cast(Of DataColumn)().ToDictionary(Function(c) c.ColumnName, Function(c) row(c)), IDictionary(Of String, Object))).ToList()
            End If
            If _data Is Nothing Then Return New List(Of IDictionary(Of String, Object))
            Return (From item In CType(_data, IEnumerable).Cast(Of Object)()
                    Select CType(item.GetType().GetProperties().Where(Function(p) p.GetIndexParameters().Length = 0).ToDictionary(Function(p) p.Name, Function(p) p.GetValue(item)), IDictionary(Of String, Object))).ToList()
        End Function

    End Class

    ''' <summary>Items looked up by name, ignoring case, or by position.</summary>
    Public Class NamedItems(Of T)
        Inherits KeyedCollection(Of String, T)

        Private ReadOnly _keyOf As Func(Of T, String)

        Friend Sub New(keyOf As Func(Of T, String))
            MyBase.New(StringComparer.OrdinalIgnoreCase)
            _keyOf = keyOf
        End Sub

        Protected Overrides Function GetKeyForItem(item As T) As String
            Return _keyOf(item)
        End Function
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New NamedItems(Of FormulaFieldDefinition)(Function(f) f.Name)
        Public ReadOnly Property Groups As New List(Of Group)
        Public ReadOnly Property SortFields As New SortFields
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New List(Of Table)
    End Class

    Public Class Table
        Public ReadOnly Property Name As String
        Public ReadOnly Property Fields As New NamedItems(Of FieldDefinition)(Function(f) f.Name)

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public MustInherit Class FieldDefinition
        Public ReadOnly Property Name As String
        Public ReadOnly Property FormulaName As String

        Protected Sub New(name As String, formulaName As String)
            Me.Name = name
            Me.FormulaName = formulaName
        End Sub

        ''' <summary>The field as the report application server knows it.</summary>
        Friend ReadOnly Property RasField As Object
            Get
                Return Me
            End Get
        End Property
    End Class

    Public Class FormulaFieldDefinition
        Inherits FieldDefinition

        Public Property Text As String

        Friend Sub New(name As String, text As String)
            MyBase.New(name, "{@" & name & "}")
            Me.Text = text
        End Sub
    End Class

    Public Class DatabaseFieldDefinition
        Inherits FieldDefinition

        Friend Sub New(table As String, name As String)
            MyBase.New(name, "{" & table & "." & name & "}")
        End Sub
    End Class

    Public Class Group
        Public ReadOnly Property ConditionField As FieldDefinition

        Friend Sub New(conditionField As FieldDefinition)
            Me.ConditionField = conditionField
        End Sub
    End Class

    ''' <summary>The sorts of a report, kept by the report application server's Sorts list.</summary>
    Public Class SortFields
        Implements IEnumerable

        Private ReadOnly _sorts As New Sorts

        Friend ReadOnly Property RasSorts As Sorts
            Get
                Return _sorts
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _sorts.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As SortField
            Get
                Return New SortField(_sorts(index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _sorts.Select(Function(s) New SortField(s)).GetEnumerator()
        End Function
    End Class

    Public Class SortField
        Private ReadOnly _sort As SortClass

        Friend Sub New(sort As SortClass)
            _sort = sort
        End Sub

        Public Property Field As FieldDefinition
            Get
                Return TryCast(_sort.SortField, FieldDefinition)
            End Get
            Set(value As FieldDefinition)
                _sort.SortField = value.RasField
            End Set
        End Property

        Public Property SortDirection As SortDirection
            Get
                Return _sort.Direction
            End Get
            Set(value As SortDirection)
                _sort.Direction = value
            End Set
        End Property
    End Class

    Public Class PrintOptions
        Public Property PrinterName As String
    End Class

    Public Class FormatEngine
        Private ReadOnly _report As ReportDocument

        Friend Sub New(report As ReportDocument)
            _report = report
        End Sub

        Public Function GetLastPageNumber(context As ReportPageRequestContext) As Integer
            ' In this stub the count comes from text lines at LinesPerPage a page, with a minimum
            ' of 1. The real engine counts its formatted pages.
            Return Math.Max(1, CInt(Math.Ceiling(_report.RenderLines().Count / ReportDocument.LinesPerPage)))
        End Function
    End Class

    Public Class EngineException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class LogOnException
        Inherits EngineException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class DataSourceException
        Inherits EngineException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
