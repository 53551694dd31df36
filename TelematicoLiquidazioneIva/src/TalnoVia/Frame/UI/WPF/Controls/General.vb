Imports System.Reflection
Imports System.Windows
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls

Namespace TalnoVia.Frame.UI.WPF.Controls
    Public Class NumericTextBox
        Inherits TextBox
        ''' <summary>
        ''' Only typed text is filtered. The base handler runs first, and setting Handled keeps a
        ''' rejected character out of the text.
        ''' </summary>
        Protected Overrides Sub OnPreviewTextInput(ByVal e As System.Windows.Input.TextCompositionEventArgs)
            MyBase.OnPreviewTextInput(e)
            If e.Text <> String.Empty Then
                Dim c As Char = Convert.ToChar(e.Text)
                ' Digits, the first character of the current culture's currency decimal separator
                ' and the minus sign pass. Everything else is dropped.
                If (Not Char.IsDigit(c)) AndAlso Not c.Equals(Convert.ToChar(Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)) AndAlso Not c.Equals("-"c) Then
                    e.Handled = True
                End If
            End If
        End Sub
    End Class
End Namespace
Module General
    ''' <summary>
    ''' Returns the text of the first DescriptionAttribute on the enum field, or the constant's name
    ''' when it has none. A value that is no single constant, such as combined flags, gives its text.
    ''' </summary>
    Public Function GetEnumDescription(ByVal EnumConstant As [Enum]) As String
        Dim fi As Reflection.FieldInfo = EnumConstant.GetType().GetField(EnumConstant.ToString())
        If fi Is Nothing Then Return EnumConstant.ToString()
        Dim attr() As DescriptionAttribute = DirectCast(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
        If attr.Length > 0 Then
            Return attr(0).Description
        Else
            Return EnumConstant.ToString()
        End If
    End Function

    ''' <summary>
    ''' Ritorna l'elemento della gridm relativa alla selezione corrente
    ''' </summary>
    Function GetRow(ByVal PrmSelector As Selector) As DataGridRow
        ' A selector that is not a DataGrid gives Nothing.
        Return findRow(TryCast(PrmSelector, DataGrid))
    End Function

    Function GetRow(ByVal PrmDataGrid As DataGrid) As DataGridRow
        Return findRow(PrmDataGrid)
    End Function

    ''' <summary>
    ''' Only these built-in integer and floating types count. Nullable wrappers and any other type
    ''' return False.
    ''' </summary>
    Function IsNumericType(ByVal datatype As System.Type) As Boolean
        Select Case datatype
            Case GetType(Byte), GetType(SByte), GetType(UInt16), GetType(UInt32), GetType(UInt64), GetType(Int16), GetType(Int32), GetType(Int64), GetType(Decimal), GetType(Double), GetType(Single)
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Function findRow(ByVal PrmDataGrid As DataGrid) As DataGridRow
        Try
            If Not PrmDataGrid Is Nothing Then
                Dim IndexRow As Integer = PrmDataGrid.SelectedIndex
                If IndexRow > -1 Then
                    ' A row out of view may have no container yet, so the grid scrolls to the item
                    ' and lays out before asking again.
                    Dim tmp As DataGridRow = TryCast(PrmDataGrid.ItemContainerGenerator.ContainerFromIndex(IndexRow), DataGridRow)
                    If tmp Is Nothing Then
                        PrmDataGrid.ScrollIntoView(PrmDataGrid.Items(IndexRow))
                        PrmDataGrid.UpdateLayout()
                        tmp = TryCast(PrmDataGrid.ItemContainerGenerator.ContainerFromIndex(IndexRow), DataGridRow)
                    End If
                    ' No grid, no selection or any exception gives Nothing.
                    Return tmp
                End If
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

End Module
