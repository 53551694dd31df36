Imports System.Windows
Imports System.Windows.Media

Public Class UIHelper
  ''' <summary>
  ''' Walks up from the parent of child until an ancestor of type T is found. It returns Nothing at
  ''' the root, and it never returns child itself.
  ''' </summary>
  Public Shared Function TryFindParent(Of T As DependencyObject)(child As DependencyObject) As T
    'get parent item
    Dim parentObject As DependencyObject = GetParentObject(child)
    'we've reached the end of the tree
    If parentObject Is Nothing Then Return Nothing
    'check if the parent matches the type we're looking for
    Dim parent As T = TryCast(parentObject, T)
    If parent IsNot Nothing Then
      Return parent
    Else
      'use recursion to proceed with next level
      Return TryFindParent(Of T)(parentObject)
    End If
  End Function


  Public Shared Function GetParentObject(child As DependencyObject) As DependencyObject
    If child Is Nothing Then Return Nothing
    'handle content elements separately
    Dim contentElement As ContentElement = TryCast(child, ContentElement)
    ' Content elements are handled first and never fall through to VisualTreeHelper, whose
    ' GetParent accepts only Visual or Visual3D objects.
    If contentElement IsNot Nothing Then
      Dim parent As DependencyObject = ContentOperations.GetParent(contentElement)
      If parent IsNot Nothing Then Return parent
      Dim fce As FrameworkContentElement = TryCast(contentElement, FrameworkContentElement)
      Return If(fce IsNot Nothing, fce.Parent, Nothing)
    End If
    'also try searching for parent in framework elements (such as DockPanel, etc)
    Dim frameworkElement As FrameworkElement = TryCast(child, FrameworkElement)
    If frameworkElement IsNot Nothing Then
      ' The logical parent is preferred. When it is Nothing, as for template parts, the visual
      ' parent is used instead.
      Dim parent As DependencyObject = frameworkElement.Parent
      If parent IsNot Nothing Then Return parent
    End If
    'if it's not a ContentElement or FrameworkElement, rely on VisualTreeHelper
    Return VisualTreeHelper.GetParent(child)
  End Function
End Class
