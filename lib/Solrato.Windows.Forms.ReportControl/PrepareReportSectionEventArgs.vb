''' <summary>
''' One section of a report being printed: the handler of ReportManager.PrepareReportSection
''' fills its variables and table rows.
''' </summary>
Public Class PrepareReportSectionEventArgs
    Inherits EventArgs

    Private ReadOnly _variableSizes As Dictionary(Of String, Size)

    ''' <param name="variableSizes">The variables the layout declares, with the sizes of their fields.</param>
    Friend Sub New(ByVal section As ReportSection, ByVal variableSizes As Dictionary(Of String, Size))
        ReportSection = section
        _variableSizes = variableSizes
        For Each name As String In variableSizes.Keys
            Variables.SetVariable(name, String.Empty)
        Next
    End Sub

    Public ReadOnly Property ReportSection() As ReportSection

    ''' <summary>
    ''' The section's variables; those the layout declares are there from the start, empty.
    ''' </summary>
    Public ReadOnly Property Variables() As New VariableCollection()

    Public ReadOnly Property TableRows() As New TableRowCollection()

    ''' <summary>
    ''' The width or height of a variable's field in hundredths of a centimetre: as the layout
    ''' declares it, otherwise the printable area of the page.
    ''' </summary>
    Public Function GetVariableProperty(ByVal name As String, ByVal [property] As VariableProperties) As Integer
        Dim size As Size = ReportDocument.PrintableSize
        If _variableSizes.ContainsKey(name) AndAlso Not _variableSizes(name).IsEmpty Then size = _variableSizes(name)
        If [property] = VariableProperties.VariableWidth Then Return size.Width
        Return size.Height
    End Function

    ''' <summary>
    ''' A device context to create the section's pictures against.
    ''' </summary>
    Public Function GetReferenceDC() As ReferenceDC
        Return New ReferenceDC()
    End Function

End Class

Public Enum VariableProperties
    VariableWidth
    VariableHeight
End Enum

''' <summary>
''' Holds a device context of a page-resolution drawing surface.
''' </summary>
Public Class ReferenceDC

    Private ReadOnly _graphics As Graphics

    Friend Sub New()
        Dim surface As New Bitmap(1, 1)
        surface.SetResolution(ReportDocument.Resolution, ReportDocument.Resolution)
        _graphics = Graphics.FromImage(surface)
        DC = _graphics.GetHdc()
    End Sub

    Public ReadOnly Property DC() As IntPtr

End Class

''' <summary>
''' Report variables by name, in the order they were declared or first set.
''' </summary>
Public Class VariableCollection
    Inherits System.Collections.ObjectModel.KeyedCollection(Of String, VariableItem)

    Public Sub SetVariable(ByVal name As String, ByVal value As Object)
        If Contains(name) Then
            Me(name).Value = value
        Else
            Add(New VariableItem(name, value))
        End If
    End Sub

    Protected Overrides Function GetKeyForItem(ByVal item As VariableItem) As String
        Return item.Name
    End Function

End Class

Public Class VariableItem

    Friend Sub New(ByVal name As String, ByVal value As Object)
        Me.Name = name
        Me.Value = value
    End Sub

    Public ReadOnly Property Name() As String

    ''' <summary>
    ''' Text, or an Image to print as a picture.
    ''' </summary>
    Public Property Value() As Object

End Class

Public Class TableRowCollection
    Inherits System.Collections.ObjectModel.Collection(Of TableRowItem)

    Public Function AddTableRow() As TableRowItem
        Dim row As New TableRowItem()
        Add(row)
        Return row
    End Function

End Class

''' <summary>
''' One row of a section's table: its cells by column name.
''' </summary>
Public Class TableRowItem
    Inherits VariableCollection

    Public Sub SetColumnVariable(ByVal name As String, ByVal value As Object)
        SetVariable(name, value)
    End Sub

End Class
