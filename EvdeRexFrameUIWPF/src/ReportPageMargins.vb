''' <summary>
''' Gestione margini documento
''' </summary>
''' <remarks></remarks>
Public Structure ReportPageMargins
    Dim bottomMargin As Integer
    Dim leftMargin As Integer
    Dim rightMargin As Integer
    Dim topMargin As Integer

    ''' <summary>
    ''' Arguments run clockwise from the top (top, right, bottom, left), not in field order;
    ''' swapping two of them silently misplaces a margin.
    ''' </summary>
    Public Sub New(ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal left As Integer)
        Me.topMargin = top
        Me.rightMargin = right
        Me.bottomMargin = bottom
        Me.leftMargin = left
    End Sub
End Structure
