' Drives a Crystal Reports ReportDocument from an IReportSettings object. InizializeReport loads
' the report file and binds data sources to the main report or to named subreports. It then sets
' parameters, rewrites formula-field text, adds sort fields and record selection formulas, and
' finally picks the printer. CreateReport, PrintReport and ExportReport each run InizializeReport
' first, then return, print or export that same document, turning engine exceptions into
' ReportException. The single ReportDocument is shared state: the constructors create it,
' InizializeReport and the Verify methods load it lazily, and ClearReport replaces it after
' DisposeReport closes it. ReportSettings must be assigned before any of these calls, because
' every one of them dereferences it; a key that is empty or "DEFAULT" in any case means the main
' report, and any other key names a subreport.
Imports System.Drawing.Printing
Imports System.Globalization

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports Valnotia.Base.Utility

Imports Valnotia.Base.Reports

''' -----------------------------------------------------------------------------
''' <summary>
''' Classe che gestisce la stampa di report crystal report
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class CrystalReportProvider
    Implements IReportProvider


#Region "Property"

    ''' <summary>
    ''' Backing field for the settings that drive every step of InizializeReport; it stays Nothing
    ''' after the parameterless constructor until the property is set.
    ''' </summary>
    Private m_ReportSettings As IReportSettings
    Public Property ReportSettings() As IReportSettings Implements IReportProvider.ReportSettings
        Get
            Return m_ReportSettings
        End Get
        Set(ByVal Value As IReportSettings)
            m_ReportSettings = Value
        End Set
    End Property

#End Region

#Region "Field"

    ''' <summary>
    ''' One document per provider, reused across calls: a second InizializeReport on the same
    ''' instance skips Load and applies the settings again to the already loaded document.
    ''' </summary>
    Private m_ReportDocument As ReportDocument
    ''' <summary>
    ''' Culture used to turn numeric values into formula text, so a Double 1234.5 is written as
    ''' "1234.5" with a period even when the machine's regional settings use a comma as decimal
    ''' separator.
    ''' </summary>
    Private _rptCultureInfo As CultureInfo = CultureInfo.GetCultureInfo("en-GB")
    ''' <summary>
    ''' Compared against the upper-cased data source key, so "default", "Default" and "DEFAULT" all
    ''' bind to the main report; the parameter, extra-field, sort and selection loops compare
    ''' against the same literal directly.
    ''' </summary>
    Private DefaultDataReport As String = "DEFAULT"

#End Region

#Region "Private Methods"

#End Region


#Region "Public Property"

    ''' <summary>
    ''' Lets callers work with the configured document directly, for example after CreateReport; the
    ''' setter is Protected, so only this class and subclasses can swap the instance.
    ''' </summary>
    Public Property ReportDocument() As ReportDocument
        Get
            Return m_ReportDocument
        End Get
        Protected Set(ByVal Value As ReportDocument)
            m_ReportDocument = Value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Restituisce la sorgente carta associata alla stampante o una nuova se non trovata
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function GetPaperSource() As PaperSource

        ' PrinterSettings for the printer named in the settings; its PaperSources lists the trays
        ' that printer reports.
        Dim ps As New System.Drawing.Printing.PrinterSettings
        ps.PrinterName = ReportSettings.PrinterName

        ' Starts from a new, empty PaperSource, which is what the caller gets when no tray name
        ' matches.
        Dim paperSource As System.Drawing.Printing.PaperSource = New System.Drawing.Printing.PaperSource
        ' The loop has no Exit For, so when several trays share the requested name, the last one
        ' in the list is returned.
        For Each cps As System.Drawing.Printing.PaperSource In ps.PaperSources
            If cps.SourceName = ReportSettings.PaperSourceName Then
                paperSource = cps
            End If
        Next

        Return paperSource

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' assegna un campo di CR al sort di un subreport/report  Se il campo è già 
    ''' assegnato non lo aggiunge, verifica che l'assegnazione sia andata a buon fine
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function assignSortField(ByRef reportdoc As ReportDocument, ByRef fd As FieldDefinition, ByVal tipOrd As String) As Boolean
        ' addSortField returns False when a sort on the same field already exists; in that case
        ' the existing sort's direction is left as it was and False is passed on.
        If addSortField(reportdoc, fd) = True Then
            ' cerca il sort field appena aggiunto e lo imposta come asc/desc
            Dim sfcount As Integer = reportdoc.DataDefinition.SortFields.Count - 1
            ' Relies on the newly added entry being last in SortFields: with two existing sorts,
            ' Count becomes 3 after the add and index 2 is read.
            Dim sf As SortField = reportdoc.DataDefinition.SortFields(sfcount)
            ' An empty direction leaves the engine's default; checkGroupsOrder uses this for the
            ' sorts it derives from groups.
            If Not String.IsNullOrEmpty(tipOrd) Then
                ' Only "DESC" in any letter case gives descending; any other non-empty text,
                ' including "ASC" or "DESC " with a trailing space, gives ascending.
                If tipOrd.Equals("DESC", StringComparison.OrdinalIgnoreCase) Then
                    sf.SortDirection = SortDirection.DescendingOrder
                Else
                    sf.SortDirection = SortDirection.AscendingOrder
                End If
            End If
            ' Assigns the field again through the public SortField API after the reflection-based
            ' add has created the entry.
            sf.Field = fd
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs only when the report has no sorts yet but has groups; it then adds each group's
    ''' condition field as a sort in default direction, so the group order comes before the
    ''' requested sort appended afterwards. Once SortFields is non-empty, later calls for the same
    ''' report do nothing.
    ''' </summary>
    Private Sub checkGroupsOrder(ByRef reportdoc As ReportDocument)
        If reportdoc.DataDefinition.SortFields IsNot Nothing AndAlso reportdoc.DataDefinition.SortFields.Count = 0 AndAlso reportdoc.DataDefinition.Groups IsNot Nothing AndAlso reportdoc.DataDefinition.Groups.Count > 0 Then
            For Each g As Group In reportdoc.DataDefinition.Groups
                assignSortField(reportdoc, g.ConditionField, String.Empty)
            Next
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' assegna un campo di CR al sort di un subreport/report  Abbiamo chiuso con Business
    ''' ma non funzia quindi usiamo reflection ...
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function addSortField(ByRef reportdoc As ReportDocument, ByRef fd As FieldDefinition) As Boolean
        ' Result stays False on the early exits; it becomes True only after the reflection calls
        ' below have completed without throwing.
        Dim returnOk As Boolean = False
        If (reportdoc Is Nothing) AndAlso (fd Is Nothing) Then
            Return returnOk
        End If
        'Se il report ha già dei ordinamenti con questo nome, non lo aggiunge
        If reportdoc.DataDefinition IsNot Nothing AndAlso reportdoc.DataDefinition.SortFields IsNot Nothing Then
            ' Duplicate check by FormulaName, ignoring case: an existing sort on {Orders.Date}
            ' blocks a new request for {orders.date}.
            For Each SortFieldItem As SortField In reportdoc.DataDefinition.SortFields
                If SortFieldItem.Field IsNot Nothing AndAlso SortFieldItem.Field.FormulaName.Equals(fd.FormulaName, StringComparison.OrdinalIgnoreCase) Then
                    Return returnOk
                End If
            Next
        End If

        ' The public SortFields collection has no Add, so the code reaches the engine's non-public
        ' RasSorts list through reflection; if these members are not found, the resulting
        ' exception reaches the Try around the sort loop in InizializeReport.
        Dim sortfields As SortFields = reportdoc.DataDefinition.SortFields
        Dim sortfieldstype As Type = sortfields.GetType
        Dim sortsgetter As System.Reflection.MethodInfo = sortfieldstype.GetMethod("get_RasSorts", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim ras As Object = sortsgetter.Invoke(sortfields, Type.EmptyTypes)
        Dim ras_type As Type = ras.GetType
        ' The declared return type of the getter is used only for its Assembly, which is where the
        ' SortClass type is looked up.
        Dim raslist As Type = sortsgetter.ReturnType
        Dim adder As System.Reflection.MethodInfo = ras_type.GetMethod("Add")

        ' Creates an empty SortClass through its public parameterless constructor, loaded from the
        ' same assembly as the sort list.
        Dim sortclass As Object = raslist.Assembly.GetType("CrystalDecisions.ReportAppServer.DataDefModel.SortClass").GetConstructor(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public, Nothing, Type.EmptyTypes, Nothing).Invoke(Type.EmptyTypes)
        Dim sortclass_type As Type = sortclass.GetType
        Dim sfsetter As System.Reflection.MethodInfo = sortclass_type.GetMethod("set_SortField", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
        ' Reads the non-public RasField behind the FieldDefinition; that object, not the
        ' FieldDefinition itself, is what the SortClass expects as its sort field.
        Dim rasField As Object = fd.GetType.GetMethod("get_RasField", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(fd, Type.EmptyTypes)
        sfsetter.Invoke(sortclass, New Object() {rasField})
        ' Add appends the new sort at the end of the list, which is the position assignSortField
        ' reads back.
        adder.Invoke(ras, New Object() {sortclass})
        returnOk = True
        Return returnOk
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Costuctor
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
        ' Creates an empty, unloaded document; the report file is loaded later by InizializeReport
        ' or by either Verify method.
        ReportDocument = New ReportDocument()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor with ReportSettings parameter
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <remarks>
    ''' Inizializzo il ReportDocument
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal settings As ReportSettings)
        ' Accepts the concrete ReportSettings type and stores it in the IReportSettings property.
        ReportDocument = New ReportDocument()
        Me.ReportSettings = settings
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Setup report configuration and set every kind of sources
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overridable Sub InizializeReport() Implements IReportProvider.InizializeReport
        ' Checks the file first, so a missing file surfaces as a ReportException of type
        ' ReportFileNotFound instead of a load error from the engine.
        If Not System.IO.File.Exists(Me.ReportSettings.ReportFileName) Then
            Throw New ReportException(ReportExceptionType.ReportFileNotFound, String.Format("Report file not found {0}", Me.ReportSettings.ReportFileName))
        End If

        ' Loads only once; VerifyParameters or VerifySubreports may already have loaded the
        ' document, and a repeated InizializeReport reuses it.
        If Not ReportDocument.IsLoaded Then
            ReportDocument.Load(Me.ReportSettings.ReportFileName)
        End If

        'Assegno le fonti dei dati a seconda del tipo di fonte dati specificata in Source
        Select Case Me.ReportSettings.DataSource.DataSourceType
            ' DataSourceType selects which interface DataSource is cast to; here each key maps to
            ' an in-memory IEnumerable.
            Case ReportDataSourceType.MemoryList
                Dim dslist As IReportDataSourceList = TryCast(Me.ReportSettings.DataSource, IReportDataSourceList)
                For Each Source As KeyValuePair(Of String, System.Collections.IEnumerable) In dslist.Sources
                    ' Entries with a Nothing key are skipped; an empty or "DEFAULT" key goes to
                    ' the main report in the Else branch.
                    If Not Source.Key Is Nothing Then
                        If Not (String.IsNullOrEmpty(Source.Key)) AndAlso Not (Source.Key.ToUpper().Equals(DefaultDataReport)) Then  'verifica se il dato deve essere associato al report(quindi non è un report a cui non sia stato associato un datasource) o a un subreport
                            Try
                                ' A key no subreport matches is skipped without error, not
                                ' reported as a failure.
                                If VerifySubreports(Source.Key) Then
                                    ReportDocument.Subreports(Source.Key).SetDataSource(Source.Value)
                                End If
                            Catch ex As Exception
                                ' When ThrowErrors is off, the error is swallowed and the
                                ' remaining sources are still bound.
                                If Me.ReportSettings.ThrowErrors Then
                                    Throw New ReportException(ReportExceptionType.AssignDataSourceFailed, "Errore nell'assegnazione delle fonti dati per il subreport """ & Source.Key & """." & vbLf & vbLf & ex.Message, ex)
                                End If
                            End Try
                        Else
                            Try
                                ReportDocument.SetDataSource(Source.Value)
                            Catch ex As Exception
                                If Me.ReportSettings.ThrowErrors Then
                                    Throw New ReportException(ReportExceptionType.AssignDataSourceFailed, "Errore nell'assegnazione delle fonti dati per il report """ & Source.Key & """." & vbLf & vbLf & ex.Message, ex)
                                End If
                            End Try
                        End If
                    End If
                Next
            ' Same routing as the MemoryList case, but each value is a DataSet.
            Case ReportDataSourceType.DataSet
                Dim dslist As IReportDataSourceDataSet = TryCast(Me.ReportSettings.DataSource, IReportDataSourceDataSet)
                For Each Source As KeyValuePair(Of String, DataSet) In dslist.Sources
                    If Not Source.Key Is Nothing Then
                        If Not (String.IsNullOrEmpty(Source.Key)) AndAlso Not (Source.Key.ToUpper().Equals(DefaultDataReport)) Then  'verifica se il dato deve essere associato al report(quindi non è un report a cui non sia stato associato un datasource) o a un subreport
                            Try
                                If VerifySubreports(Source.Key) Then
                                    ReportDocument.Subreports(Source.Key).SetDataSource(Source.Value)
                                End If
                            Catch ex As Exception
                                If Me.ReportSettings.ThrowErrors Then
                                    Throw New ReportException(ReportExceptionType.AssignDataSourceFailed, "Errore nell'assegnazione delle fonti dati per il subreport """ & Source.Key & """." & vbLf & vbLf & ex.Message, ex)
                                End If
                            End Try
                        Else
                            Try
                                ReportDocument.SetDataSource(Source.Value)
                            Catch ex As Exception
                                If Me.ReportSettings.ThrowErrors Then
                                    Throw New ReportException(ReportExceptionType.AssignDataSourceFailed, "Errore nell'assegnazione delle fonti dati per il report """ & Source.Key & """." & vbLf & vbLf & ex.Message, ex)
                                End If
                            End Try
                        End If
                    End If
                Next
            ' Database mode binds no data directly; it only supplies logon credentials.
            Case ReportDataSourceType.DatabaseData
                Dim dbdata As IReportDataSourceDatabase = TryCast(Me.ReportSettings.DataSource, IReportDataSourceDatabase)
                ' Logon is applied only when user, password, server and database are all
                ' non-empty; otherwise no SetDatabaseLogon call is made.
                If Not String.IsNullOrEmpty(dbdata.Username) AndAlso Not String.IsNullOrEmpty(dbdata.Password) AndAlso Not String.IsNullOrEmpty(dbdata.Server) AndAlso Not String.IsNullOrEmpty(dbdata.Database) Then
                    ReportDocument.SetDatabaseLogon(dbdata.Username, dbdata.Password, dbdata.Server, dbdata.Database)
                End If
            ' No data binding is done for this source type.
            Case ReportDataSourceType.None
        End Select


        'Imposto i parametri
        For Each field As IReportField In ReportSettings.Parameters
            ' Parameters with an empty name are skipped entirely.
            If (Not String.IsNullOrEmpty(field.Name)) Then
                ' A non-empty ReportToLink other than "DEFAULT" names a subreport, and the
                ' three-argument overload sets the parameter inside that subreport.
                If Not String.IsNullOrEmpty(field.ReportToLink) AndAlso Not field.ReportToLink.ToUpper().Equals("DEFAULT") Then
                    Try
                        ReportDocument.SetParameterValue(field.Name, field.Value, field.ReportToLink)
                    Catch ex As Exception
                        If Me.ReportSettings.ThrowErrors Then
                            Throw New ReportException(ReportExceptionType.AssignParameterFailed, "Errore nell'assegnazione del parametro """ & field.Name & """" & vbLf & " Valore: " & field.Value.ToString() & vbLf & " Sottoreport: " & field.ReportToLink & vbLf & vbLf & ex.Message, ex.InnerException)
                        End If
                    End Try
                Else
                    Try
                        ' The two-argument overload targets the main report.
                        ReportDocument.SetParameterValue(field.Name, field.Value)
                    Catch ex As Exception
                        If Me.ReportSettings.ThrowErrors Then
                            Throw New ReportException(ReportExceptionType.AssignParameterFailed, "Errore nell'assegnazione del parametro """ & field.Name & """" & vbLf & " Valore: " & field.Value.ToString() & vbLf & vbLf & ex.Message, ex.InnerException)
                        End If
                    End Try
                End If
            End If
        Next

        'Imposto gli altri campi
        For Each field As IReportField In ReportSettings.ExtraFields
            ' Extra fields are not parameters: their values are written as literal text into
            ' formula fields with the same name, ignoring case.
            If (Not String.IsNullOrEmpty(field.Name)) Then
                If Not String.IsNullOrEmpty(field.ReportToLink) AndAlso Not field.ReportToLink.ToUpper().Equals("DEFAULT") Then
                    Try
                        'Cerco il campo nel subreport se è associato ad un subreport
                        For Each sub_rep As CrystalDecisions.CrystalReports.Engine.ReportDocument In ReportDocument.Subreports
                            ' Matches the subreport by its exact name, ignoring case, unlike
                            ' VerifySubreports, which accepts a substring.
                            If sub_rep.Name.Equals(field.ReportToLink, StringComparison.OrdinalIgnoreCase) Then
                                For Each f As FormulaFieldDefinition In sub_rep.DataDefinition.FormulaFields
                                    If f.Name.Equals(field.Name, StringComparison.OrdinalIgnoreCase) Then
                                        ' A numeric value becomes bare formula text, so a value of
                                        ' 12.5 produces the formula 12.5.
                                        If field.Type = ReportFieldType.FIELD_NUMBER Then
                                            'setto il valore del dato
                                            'prima di settarlo svuoto la formula,altrimenti errore di validazione 
                                            f.Text = String.Empty
                                            'in caso Value sia nulla uscendo lascio la formula vuota, verrà stampato null.
                                            If field.Value Is Nothing Then
                                                ' Exits only the formula loop; the formula text has
                                                ' already been cleared, so a Nothing value leaves
                                                ' the formula empty.
                                                Exit For
                                            End If
                                            'Il field value deve essere formattato nella cuture info del report( en-GB, occhio La C ultima è maiuscola) , NON nella cuture info delle impostazioni internazionali del formtatore.
                                            If TypeOf field.Value Is IConvertible Then
                                                ' IConvertible values such as Decimal 1234.5 are
                                                ' written with the report culture as "1234.5"; other
                                                ' types fall back to their own ToString.
                                                f.Text = CType(field.Value, IConvertible).ToString(_rptCultureInfo)
                                            Else
                                                f.Text = field.Value.ToString()
                                            End If
                                        Else
                                            ' Aggiunto per gestire le virgolette nel testo da stampare. Sostituisco le singole virgolette in doppie virgolette, come da string constant di CR.
                                            Dim valAsString As String = If(field.Value IsNot Nothing, field.Value.ToString().Replace("'", "''"), String.Empty)
                                            ' List fields wrap the value in braces, so "a,b"
                                            ' becomes {a,b}; the apostrophe doubling above still
                                            ' applies.
                                            If field.Type = ReportFieldType.FIELD_LIST Then
                                                f.Text = "{" & valAsString & "}"
                                            Else
                                                ' Other types become a single-quoted string constant
                                                ' with apostrophes doubled, so O'Neil becomes
                                                ' 'O''Neil' and a Nothing value becomes ''.
                                                f.Text = String.Format("'{0}'", valAsString)
                                            End If
                                        End If
                                        ' Stops after the first formula with the requested name in
                                        ' this subreport; the outer loop still visits any other
                                        ' subreport with the same name.
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    Catch ex As Exception
                        If Me.ReportSettings.ThrowErrors Then
                            Throw New ReportException(ReportExceptionType.AssignParameterFailed, "Errore nell'assegnazione del parametro """ & field.Name & """" & vbLf & " Valore: " & field.Value.ToString() & vbLf & " Sottoreport: " & field.ReportToLink & vbLf & vbLf & ex.Message, ex.InnerException)
                        End If
                    End Try
                Else
                    Try
                        'Cerco il campo nel report master
                        For Each f As FormulaFieldDefinition In ReportDocument.DataDefinition.FormulaFields
                            ' The main report branch applies the same number, list and string
                            ' rules to the main report's formula fields.
                            If f.Name.Equals(field.Name, StringComparison.OrdinalIgnoreCase) Then
                                If field.Type = ReportFieldType.FIELD_NUMBER Then
                                    'setto il valore del dato
                                    'prima di settarlo svuoto la formula,altrimenti errore di validazione 
                                    f.Text = String.Empty
                                    'in caso Value sia nulla uscendo lascio la formula vuota, verrà stampato null.
                                    If field.Value Is Nothing Then
                                        ' Exits the formula loop and leaves the formula empty when
                                        ' the value is Nothing.
                                        Exit For
                                    End If
                                    'Il field value deve essere formattato nella cuture info del report( en-GB, occhio La C ultima è maiuscola) , NON nella cuture info delle impostazioni internazionali del formtatore.
                                    If TypeOf field.Value Is IConvertible Then
                                        f.Text = CType(field.Value, IConvertible).ToString(_rptCultureInfo)
                                    Else
                                        f.Text = field.Value.ToString()
                                    End If
                                Else
                                    ' Aggiunto per gestire le virgolette nel testo da stampare. Sostituisco le singole virgolette in doppie virgolette, come da string constant di CR.
                                    Dim valAsString As String = If(field.Value IsNot Nothing, field.Value.ToString().Replace("'", "''"), String.Empty)
                                    If field.Type = ReportFieldType.FIELD_LIST Then
                                        f.Text = "{" & valAsString & "}"
                                    Else
                                        f.Text = String.Format("'{0}'", valAsString)
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                        If Me.ReportSettings.ThrowErrors Then
                            Throw New ReportException(ReportExceptionType.AssignParameterFailed, "Errore nell'assegnazione del parametro """ & field.Name & """" & vbLf & " Valore: " & field.Value.ToString() & vbLf & vbLf & ex.Message, ex.InnerException)
                        End If
                    End Try
                End If
            End If
        Next
        'Imposto i dati per gli ordinamenti
        For Each field As IReportField In ReportSettings.SortFields
            ' For sort fields, Name selects the field and Parameter carries the direction text
            ' passed to assignSortField.
            If (Not String.IsNullOrEmpty(field.Name)) Then
                If Not String.IsNullOrEmpty(field.ReportToLink) AndAlso Not field.ReportToLink.ToUpper().Equals("DEFAULT") Then
                    Try
                        'Cerco il campo nel subreport se è associato ad un subreport
                        For Each sub_rep As CrystalDecisions.CrystalReports.Engine.ReportDocument In ReportDocument.Subreports
                            If sub_rep.Name.Equals(field.ReportToLink, StringComparison.OrdinalIgnoreCase) Then
                                Dim rep As CrystalDecisions.CrystalReports.Engine.ReportDocument = sub_rep
                                Dim fdsort As FieldDefinition = Nothing
                                ' Direction defaults to "ASC" when Parameter is Nothing.
                                Dim tipord As String = If(field.Parameter IsNot Nothing, field.Parameter.ToString(), "ASC")
                                ' Group-derived sorts are added before the requested one, so they
                                ' take precedence in the sort order.
                                checkGroupsOrder(rep)
                                ' A leading "@" selects a formula field by its name without the
                                ' prefix, so "@Total" reads FormulaFields("Total"); any other name
                                ' is looked up in the first database table, so "Amount" reads
                                ' Tables(0).Fields("Amount").
                                If field.Name.StartsWith("@") Then
                                    fdsort = sub_rep.DataDefinition.FormulaFields(field.Name.Substring(1))
                                Else
                                    fdsort = sub_rep.Database.Tables(0).Fields(field.Name)
                                End If
                                ' The Boolean result is not checked, so asking for a field that is
                                ' already sorted does nothing and raises no error.
                                assignSortField(rep, fdsort, tipord)
                            End If
                        Next
                    Catch ex As Exception
                        If Me.ReportSettings.ThrowErrors Then
                            ' Convert.ToString turns a Nothing value into an empty string for the
                            ' message.
                            Throw New ReportException(ReportExceptionType.AssignParameterFailed, "Errore nell'assegnazione dell` ordinamento """ & field.Name & """" & vbLf & " Valore: " & Convert.ToString(field.Value) & vbLf & " Sottoreport: " & field.ReportToLink & vbLf & vbLf & ex.Message, ex.InnerException)
                        End If
                    End Try
                Else
                    Try
                        'Cerco il campo nel report master

                        Dim rep As ReportDocument = ReportDocument
                        Dim fd As FieldDefinition = Nothing
                        Dim tipord As String = If(field.Parameter IsNot Nothing, field.Parameter.ToString(), "ASC")
                        ' Same ordering rule as the subreport branch: groups first, then the
                        ' requested field.
                        checkGroupsOrder(rep)
                        If field.Name.StartsWith("@") Then
                            fd = ReportDocument.DataDefinition.FormulaFields(field.Name.Substring(1))
                        Else
                            fd = ReportDocument.Database.Tables(0).Fields(field.Name)
                        End If
                        ' A duplicate request is again ignored without error.
                        assignSortField(rep, fd, tipord)

                    Catch ex As Exception
                        If Me.ReportSettings.ThrowErrors Then
                            Throw New ReportException(ReportExceptionType.AssignParameterFailed, "Errore nell'assegnazione dell`ordinamento  """ & field.Name & """" & vbLf & " Valore: " & Convert.ToString(field.Value) & vbLf & vbLf & ex.Message, ex.InnerException)
                        End If
                    End Try
                End If
            End If
        Next

        'Impostazione della formula di selezione definita per i soli report
        For Each sRecordSelectionFormula As KeyValuePair(Of String, String) In Me.ReportSettings.RecordSelectionFormula
            ' The key names a subreport; an empty key or "DEFAULT" sets the formula on the main
            ' report instead.
            If (Not String.IsNullOrEmpty(sRecordSelectionFormula.Key) AndAlso Not sRecordSelectionFormula.Key.ToUpper().Equals("DEFAULT")) Then 'Key è il subreport
                'Per sottoreport, devo associare la record selection formula di quel sottoreport
                For Each sub_rep As CrystalDecisions.CrystalReports.Engine.ReportDocument In ReportDocument.Subreports
                    If sub_rep.Name.Equals(sRecordSelectionFormula.Key, StringComparison.OrdinalIgnoreCase) Then
                        ' An empty formula value leaves the subreport's existing selection formula
                        ' unchanged.
                        If Not String.IsNullOrEmpty(sRecordSelectionFormula.Value) Then
                            sub_rep.RecordSelectionFormula = sRecordSelectionFormula.Value
                        End If
                    End If
                Next
            Else
                ' An empty formula value leaves the main report's existing selection formula
                ' unchanged.
                If Not String.IsNullOrEmpty(sRecordSelectionFormula.Value) Then 'Key è il report main
                    ReportDocument.RecordSelectionFormula = sRecordSelectionFormula.Value
                End If
            End If
        Next

        ' Set last, after all other configuration; PrintToPrinter in PrintReport then sends the
        ' report to this printer.
        ReportDocument.PrintOptions.PrinterName = Me.ReportSettings.PrinterName

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Create report
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function CreateReport() As ReportDocument

        ' Returns the same instance the provider keeps, so a later ClearReport or DisposeReport
        ' closes the document the caller received.
        Try
            Me.InizializeReport()
        Catch ex As ReportException
            Throw ex
        End Try

        Return ReportDocument
    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Print report
    ''' </summary>
    ''' <param name="booCollate"></param>
    ''' <param name="intPageStart"></param>
    ''' <param name="intPageEnd"></param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Sub PrintReport(ByVal booCollate As Boolean, ByVal intPageStart As Integer, ByVal intPageEnd As Integer) Implements IReportProvider.PrintReport
        Try
            ' Every print starts by initializing again; because the document stays loaded, this
            ' applies the current settings to the existing document.
            Me.InizializeReport()
        Catch ex As ReportException
            Throw ex
        End Try
        ' Get ready to actually print.
        Try
            ' The number of copies comes from the settings, while collation and page range come
            ' from the caller; engine exceptions are mapped to ReportException types, and the
            ' specific Catch clauses come before EngineException so they are matched first.
            ReportDocument.PrintToPrinter(Me.ReportSettings.ReportCopies, booCollate, intPageStart, intPageEnd)
        Catch ex As LogOnException
            'controllo di login al db
            Throw New ReportException(ReportExceptionType.LoginFailed, ex.Message)
        Catch ex As DataSourceException
            Throw New ReportException(ReportExceptionType.DatabaseConnecionFailed, ex.Message)
        Catch ex As EngineException
            Throw New ReportException(ReportExceptionType.GenericError, ex.Message)
        Catch ex As Exception
            ' Any other exception propagates to the caller.
            Throw ex
        End Try

    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Export report
    ''' </summary>
    ''' <param name="strFileName"></param>
    ''' <param name="enuExportFormat"></param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Sub ExportReport(ByVal strFileName As String, ByVal enuExportFormat As enuExportFormatType) Implements IReportProvider.ExportReport

        Try
            Me.InizializeReport()
        Catch ex As ReportException
            Throw ex
        End Try

        ' Export always goes to a disk file at strFileName.
        Dim objExportByDiskOption As New DiskFileDestinationOptions

        objExportByDiskOption.DiskFileName = strFileName

        ' Changes the document's own ExportOptions, so these destination and format settings
        ' remain on the document after the export.
        Dim objExportOption As ExportOptions = ReportDocument.ExportOptions

        With objExportOption
            .DestinationOptions = objExportByDiskOption
            .ExportDestinationType = ExportDestinationType.DiskFile
            .ExportFormatType = enuExportFormat
        End With

        Try
            ' The same three engine exceptions are mapped as in PrintReport; there is no general
            ' Catch here, so any other exception propagates as it is.
            ReportDocument.Export()
        Catch ex As LogOnException
            'controllo di login al db
            Throw New ReportException(ReportExceptionType.LoginFailed, ex.Message)
        Catch ex As DataSourceException
            Throw New ReportException(ReportExceptionType.DatabaseConnecionFailed, ex.Message)
        Catch ex As EngineException
            Throw New ReportException(ReportExceptionType.GenericError, ex.Message)
        End Try


    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Close report and reset 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Sub ClearReport() Implements IReportProvider.ClearReport
        ' Closing and then creating a fresh document makes the provider reusable: the next
        ' InizializeReport finds IsLoaded False and loads the file again.
        DisposeReport()
        Me.ReportDocument = New ReportDocument
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Dispose report
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub DisposeReport() Implements IReportProvider.DisposeReport
        ' DisposeReport on its own leaves the disposed instance in ReportDocument; ClearReport is
        ' the call that also replaces it.
        If Not ReportDocument Is Nothing Then
            ReportDocument.Close()
            ReportDocument.Dispose()
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Verifica che il parametro specificato sia un parametro del report
    ''' </summary>
    ''' <param name="field"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function VerifyParameters(ByVal field As IReportField) As Boolean Implements IReportProvider.VerifyParameters
        ' Starts as False, so an empty file name, a Nothing document or a name with no match all
        ' return False.
        Dim findParam As Boolean
        If Not String.IsNullOrEmpty(ReportSettings.ReportFileName) Then
            If ReportDocument IsNot Nothing Then
                ' Loads the report file if needed, so calling this before InizializeReport also
                ' loads the document.
                If Not ReportDocument.IsLoaded Then
                    ReportDocument.Load(ReportSettings.ReportFileName)
                End If
                'Verifica l'esistenza del parametro nel report (soltanto in caso crystal)
                For Each param As CrystalDecisions.Shared.ParameterField In ReportDocument.ParameterFields
                    ' Compares only names; the field's value and type play no part in the check.
                    If param.Name = field.Name Then
                        findParam = True
                        Exit For
                    End If
                Next
            End If
        End If
        Return findParam
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Verifica che il subreport specificata sia un sottoreport del report
    ''' </summary>
    ''' <param name="subRepName"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function VerifySubreports(ByVal subRepName As String) As Boolean Implements IReportProvider.VerifySubreports
        ' Starts as False, so an empty file name, a Nothing document or a name with no match all
        ' return False.
        Dim findSubReport As Boolean
        If Not String.IsNullOrEmpty(ReportSettings.ReportFileName) Then
            If ReportDocument IsNot Nothing Then
                If Not ReportDocument.IsLoaded Then
                    ReportDocument.Load(ReportSettings.ReportFileName)
                End If
                For Each sub_rep As CrystalDecisions.CrystalReports.Engine.ReportDocument In ReportDocument.Subreports
                    ' Substring match that ignores case: "Det" is accepted for a subreport named
                    ' "Details"; InizializeReport relies on this check before binding subreport
                    ' data.
                    If sub_rep.Name.IndexOf(subRepName, StringComparison.OrdinalIgnoreCase) >= 0 Then
                        findSubReport = True
                        Exit For
                    End If
                Next
            End If
        End If
        Return findSubReport
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Restituisce il numero di pagina dell'ultima pagina del report
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overridable Function GetLastPageNumber() As Integer Implements IReportProvider.GetLastPageNumber
        Try
            ' Returns 0 when there is no document.
            If ReportDocument Is Nothing Then Return 0
            Return ReportDocument.FormatEngine.GetLastPageNumber(New ReportPageRequestContext())
        Catch ex As Exception
            ' Any failure also yields 0, so callers cannot tell an error from the no-document
            ' case.
            Return 0
        End Try
    End Function

#End Region
End Class
