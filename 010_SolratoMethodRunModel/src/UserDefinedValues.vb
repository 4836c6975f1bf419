''' <summary>
''' Describes one user-defined cycle variable: its name, its data type and whether it is the
''' predefined column of the cycle table.
''' </summary>
Public Class UserDefinedValues
    Private _variableName As String
    Private _dataTypeValue As userDefinedDataTypes
    Private _predefinedColumn As Boolean


    ''' <summary>
    ''' Define User defined variable data types
    ''' </summary>
    Public Enum userDefinedDataTypes

        ''' <summary>
        ''' This is the first member, so a new object reports dataTypeNumeric until DataTypeValue is
        ''' set.
        ''' </summary>
        dataTypeNumeric

        dataTypeText

        dataTypeCustom
    End Enum

    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    Public Sub New()
    End Sub


    ''' <summary>
    ''' the variable name of the current object
    ''' </summary>
    ''' <value>VariableName</value>
    Public Property VariableName() As String
        Get
            ' This is Nothing until set, because the default constructor assigns no fields.
            Return _variableName
        End Get
        Set(ByVal VariableName As String)
            _variableName = VariableName
        End Set
    End Property


    ''' <summary>
    ''' Refer to userDefinedDataTypes
    ''' </summary>
    ''' <value>userDefinedDataTypes</value>
    Public Property DataTypeValue() As userDefinedDataTypes
        Get
            Return _dataTypeValue
        End Get
        Set(ByVal DataTypeValue As userDefinedDataTypes)
            _dataTypeValue = DataTypeValue
        End Set
    End Property

    ''' <summary>
    ''' indicate whether which column is the first column 
    ''' in the User Defined in Cycle Table
    ''' </summary>
    Public Property PredefinedColumn() As Boolean
        Get
            Return _predefinedColumn
        End Get
        Set(ByVal value As Boolean)
            _predefinedColumn = value
        End Set
    End Property

End Class
