' Holds one variable name together with its already formatted text and a flag for fixed-font
' output. Instances sort by name without regard to case through CompareTo. Rename is the only
' member that changes an instance after construction.
Option Explicit On
Option Strict Off
Public Class VariableValue
    Implements IComparable
    'PURPOSE:
    '   Store one variable name/value pair with formatting information

    Private _name As String
    Private _value As String
    Private _useFixedFont As Boolean

    '------------------------------------------------
    'Properties
    '------------------------------------------------

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property

    Public ReadOnly Property UseFixedFont() As Boolean
        Get
            Return _useFixedFont
        End Get
    End Property

    '------------------------------------------------
    'Constructors
    '------------------------------------------------

    Public Sub New(ByVal [name] As String, ByVal [value] As String, ByVal [useFixedFont] As Boolean)
        _name = [name]
        _value = [value]
        _useFixedFont = [useFixedFont]
    End Sub

    '------------------------------------------------
    'Functions
    '------------------------------------------------

    Friend Sub Rename(ByVal [name] As String)
        ' Changes only the stored name. VariableValues.Rename removes the old hashtable key and
        ' stores the value again under the new name, so both stay in step.
        _name = name
    End Sub

    ''' <summary>
    ''' Ignores case, so "Max RU" and "max ru" return 0. The argument must be a VariableValue
    ''' instance.
    ''' </summary>
    Public Function CompareTo(ByVal [obj] As Object) As Integer Implements System.IComparable.CompareTo
        Dim mObj As VariableValue = CType(obj, VariableValue)
        'return string compare function on the variable name
        Return String.Compare(_name, mObj.Name, True)
    End Function

End Class
