' Declares the options for when a wizard step cannot proceed, and three event argument classes
' that carry a new step number, a marker and back colour pair, or a new cannot-proceed behaviour.
' Each value is set once in the constructor and exposed only through a read-only property.
Option Explicit On 
Option Strict On
Public Enum BehaviourOnCanNotProceed
    ''' <summary>
    ''' The values are fixed explicitly at 0, 1 and 2, so stored integers keep their meaning if the
    ''' members are reordered.
    ''' </summary>
    NO_ACTION = 0
    DISABLE_NEXT = 1
    SHOW_PROBLEM_MESSAGE = 2
End Enum


Public Class WizStepChangedEventArgs
    Inherits EventArgs
    Private _newStep As Integer

    Public Sub New(ByVal theNewStep As Integer)
        _newStep = theNewStep
    End Sub

    Public ReadOnly Property StepNumber() As Integer
        Get
            Return _newStep
        End Get
    End Property
End Class


Public Class WizStepColorEventArgs
    Inherits EventArgs
    Private _newMarkerColor As Color
    Private _newBackColor As Color

    ''' <summary>
    ''' The marker colour comes first, then the back colour; swapped arguments still compile but
    ''' exchange the two colours.
    ''' </summary>
    Public Sub New(ByVal newMarkerColor As Color, ByVal newBackColor As Color)
        _newBackColor = newBackColor
        _newMarkerColor = newMarkerColor
    End Sub


    Public ReadOnly Property NewMarkerColor() As Color
        Get
            Return _newMarkerColor
        End Get
    End Property

    Public ReadOnly Property NewBackColor() As Color
        Get
            Return _newBackColor
        End Get
    End Property

End Class

Public Class WizNavCantProceedBehaviourChangedEventArgs
    Inherits EventArgs
    Private _newCantProceedBehaviour As BehaviourOnCanNotProceed

    Public Sub New(ByVal newCantProceedBehaviour As BehaviourOnCanNotProceed)
        _newCantProceedBehaviour = newCantProceedBehaviour
    End Sub


    Public ReadOnly Property CantProceedBehaviour() As BehaviourOnCanNotProceed
        Get
            Return _newCantProceedBehaviour
        End Get
    End Property


End Class
