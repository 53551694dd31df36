' Records the entity behind a bound control and that entity's Modified flag, so the flag can be
' put back later. Each SaveEntityState overload first clears Entity, then hands one or more of the
' control's dependency properties to findEntityState. That function reads a CurrentItemData
' property from the binding's data item by reflection and keeps the value only when it implements
' IEntityAncestor. RestoreEntityState writes the saved flag back, so it must follow a
' SaveEntityState call on the same instance.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class EntityAncestorBindingHelper

    Private PROP_CurrentItemData As String = "CurrentItemData"
    ''' <summary>
    ''' Holds Modified as read by the last lookup that found an entity.
    ''' </summary>
    Private saveModifiedState As Boolean = False

#Region " Members "

    ''' <summary>
    ''' Trova l'oggetto entità in BindData come proprietà CurrentItemData
    ''' </summary>
    Private Function findEntityState(ByVal PrmElement As FrameworkElement, ByVal PrmDpProp As DependencyProperty) As Boolean
        Dim be As BindingExpression = PrmElement.GetBindingExpression(PrmDpProp)
        If Not be Is Nothing Then
            If Not be.DataItem Is Nothing Then
                Dim tp As Type = be.DataItem.GetType()
                ' Any exception from the reflection lookup or the property getter is swallowed,
                ' and the function returns False.
                Try
                    Dim myProp As System.Reflection.PropertyInfo = tp.GetProperty(PROP_CurrentItemData)
                    If Not myProp Is Nothing Then
                        Dim CurrentItem As Object = myProp.GetValue(be.DataItem, Nothing)
                        If Not CurrentItem Is Nothing Then
                            Me.Entity = TryCast(CurrentItem, IEntityAncestor)
                        End If

                        If Not Entity Is Nothing Then
                            saveModifiedState = Entity.Modified
                            Return True
                        End If
                    End If
                Catch sc As Exception
                End Try
            End If
        End If
        Return False
    End Function

#End Region

    Public Property Entity() As IEntityAncestor

    Public Sub SaveEntityState(ByVal _myTextBox As TextBox)
        Entity = Nothing
        findEntityState(_myTextBox, TextBox.TextProperty)
    End Sub

    Public Sub SaveEntityState(ByVal _myTextBlock As TextBlock)
        Entity = Nothing
        findEntityState(_myTextBlock, TextBlock.TextProperty)
    End Sub

    Public Sub SaveEntityState(ByVal _mySelector As ComboBox)
        Entity = Nothing
        ' The properties are tried in this order: Text, then SelectedItem, then SelectedValue. The
        ' first binding that yields an entity wins.
        For Each dp As DependencyProperty In New DependencyProperty() {ComboBox.TextProperty, ComboBox.SelectedItemProperty, ComboBox.SelectedValueProperty}
            If findEntityState(_mySelector, dp) Then
                Exit For
            End If
        Next
    End Sub

    Public Sub RestoreEntityState()
        ' When no entity was found, nothing happens. When the flag already matches, for example
        ' saved False and still False, it is left untouched.
        If Not Entity Is Nothing AndAlso Entity.Modified <> saveModifiedState Then
            Entity.Modified = saveModifiedState
        End If
    End Sub

End Class
