' Holds named method variables with string values and a flag marking a value as still to be
' evaluated. The list stores each variable under its upper-cased name, and every keyed add,
' lookup, remove and contains call upper-cases the name it is given, so matching ignores case.
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Math

Namespace Mdl

Public Class MDLMethodVariable
    Private _name As String
    Private _value As String
    Private _needsEvaluation As Boolean

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal Value As String)
            _value = Value
        End Set
    End Property

    Public Property NeedsEvaluation() As Boolean
        Get
            Return _needsEvaluation
        End Get
        Set(ByVal Value As Boolean)
            _needsEvaluation = Value
        End Set
    End Property

    ''' <summary>
    ''' A new variable starts marked as not needing evaluation.
    ''' </summary>
    Friend Sub New(ByVal name As String, ByVal value As String)
        _name = name
        _value = value
        _needsEvaluation = False
    End Sub

End Class

Public Class MDLMethodVariableList : Inherits OrderedCollection

    Public Sub New()
        ' No comparer is passed, so case-insensitive matching depends only on the ToUpper calls in
        ' the keyed members.
        MyBase.New()
    End Sub

    Public Overloads Sub Add(ByVal variable As MDLMethodVariable)
        MyBase.Add(variable.Name.ToUpper, variable)
    End Sub

    Public Overloads Sub Remove(ByVal name As String)
        MyBase.Remove(name.ToUpper)
    End Sub
    Public Overloads Sub Remove(ByVal index As Integer)
        MyBase.Remove(index)
    End Sub

    Public Shadows Function Item(ByVal name As String) As MDLMethodVariable
        Return DirectCast(MyBase.Item(name.ToUpper), MDLMethodVariable)
    End Function
    Public Shadows Function Item(ByVal index As Integer) As MDLMethodVariable
        Return DirectCast(MyBase.Item(index), MDLMethodVariable)
    End Function

    Public Function ContainsVariable(ByVal name As String) As Boolean
        Return MyBase.ContainsKey(name.ToUpper)
    End Function

End Class

End Namespace
