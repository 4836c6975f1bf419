Imports Solrato.MethodRun.Util

Imports Solrato.Framework.ExceptionHandling
Imports log4net

#Region " CycleInstance "
''' <summary>
''' Cycle code object that represents one cycle code from
''' the CycleCode object with various data connected
''' to it.
''' </summary>
''' <remarks></remarks>
Public Class CycleInstance
    Implements ICloneable

    'Reference to mother (cycle code instance) should not happened
    '___ Private part _______________________________________________________
    Private _cycleCodeReference As CycleCode

    ''' <summary>
    ''' The lists in this class are shared with whoever passed them in. Nothing here copies them
    ''' except Clone, which copies variableList only.
    ''' </summary>
    Private _variableList As KeyValueList
    Private _initialSettingsParam As KeyValueList
    Private _initialSettingsMDLCode As String

    ''' <summary>Holds the value in pre command list in start of the current MDL code.</summary>
    Private _blockId As String
    ''' <summary>This is the field references that contains variable fields.</summary>
    Private _variableFields As ArrayList
    ''' <summary>
    ''' This is not used, but should be used as substitute for cycleCodeReference,
    ''' like field data and other information can be copied to this class.
    ''' </summary>
    Private _commandDataForCycle As KeyValueList
    ''' <summary>This points to the cycle instance in the icl code.</summary>
    Private _cycleInstanceRef As CycleInstance


    Private _keyWordValues As KeyValueList

    ''' <summary>
    ''' This logger is shared by all instances but assigned in every constructor, so it stays
    ''' Nothing until the first instance is created.
    ''' </summary>
    Private Shared _log As ILog

    ''' <summary>
    ''' The list contains the information about the position and solution field. The purpose of this liste is just
    ''' to make sure, that we only resolve one reference per positionfield. In other words, instead of creating a new
    ''' instance of e.g. a peptide field in the data, several fields with different peptides, this list is used to ensure, 
    ''' that one reference to a peptide field is created per positionfield.
    ''' </summary>
    ''' <remarks>This is a second part of how to optimize the runmethod in epicam</remarks>
    Private _positionSolutionNames As KeyValueList

    Private _cycleVariableList As KeyValueList

    Private _codeBetweenCyclesFields As FieldDataContainer
    Private _codeBetweenCyclesVariables As KeyValueList

    ''' <summary>
    ''' Contains number of cycle instance in original mdl code. One mdl code
    ''' can be used in several commands.
    ''' </summary>
    ''' <remarks></remarks>
    Private _originalCycleInstanceNumber As Integer

    ''' <summary>
    ''' Set to true if resuming a runmethod with a start cycle on the current cycle
    ''' then these calls should be skipped.
    ''' </summary>
    ''' <remarks></remarks>
    Private _doNotRunCycle As Boolean


    '___ Constructors _______________________________________________________ 

    ''' <summary>
    ''' Constructor for cycle instance.
    ''' </summary>
    Friend Sub New(ByVal cycleCodeRef As CycleCode _
                  , ByVal variables As KeyValueList _
                  , ByVal keyWordValuesList As KeyValueList _
                  , ByVal commandDataForCycle As KeyValueList _
                  , ByVal cycleVariableList As KeyValueList _
                  , ByVal originalCycleInstanceNumber As Integer _
                )
        ' The lists are stored as given, so the caller and this instance see each other's changes
        ' to them. _positionSolutionNames is not set here and stays Nothing until
        ' ResetPositionSolutionNamesList runs.
        cycleCodeReference = cycleCodeRef
        variableList = variables
        _keyWordValues = keyWordValuesList
        _commandDataForCycle = commandDataForCycle
        _cycleVariableList = cycleVariableList
        _originalCycleInstanceNumber = originalCycleInstanceNumber

        _log = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
    End Sub


    '___ Public Properties __________________________________________________

    '___ Private Properties _________________________________________________
#Region " Private Properties "

#Region " Constructor initiated "
    ''' <summary>
    '''   Gets the MDL block id in Pro command list.
    ''' </summary>
    ''' <value></value>
    Friend Property blockId() As String
        Get
            Return _blockId
        End Get
        Set(ByVal Value As String)
            _blockId = Value
        End Set
    End Property

    ''' <summary>
    '''   Gets the mother object (cycle code reference).
    ''' </summary>
    ''' <value></value>
    Friend Property cycleCodeReference() As CycleCode
        Get
            Return _cycleCodeReference
        End Get
        Set(ByVal Value As CycleCode)
            _cycleCodeReference = Value
        End Set
    End Property

#End Region

#Region " CycleCodeInstData initiated "

    Friend Property variableList() As KeyValueList
        Get
            Return _variableList
        End Get
        Set(ByVal Value As KeyValueList)
            _variableList = Value
        End Set
    End Property

    Friend Property initialSettingsParam() As KeyValueList
        Get
            Return _initialSettingsParam
        End Get
        Set(ByVal Value As KeyValueList)
            _initialSettingsParam = Value
        End Set
    End Property


    Friend Property initialSettingsMDLCode() As String
        Get
            Return _initialSettingsMDLCode
        End Get
        Set(ByVal Value As String)
            _initialSettingsMDLCode = Value
        End Set
    End Property

#End Region

    Friend Property variableFields() As ArrayList
        Get
            Return _variableFields
        End Get
        Set(ByVal Value As ArrayList)
            _variableFields = Value
        End Set
    End Property

    Friend Property cycleInstanceRef() As CycleInstance
        Get
            Return _cycleInstanceRef
        End Get
        Set(ByVal Value As CycleInstance)
            _cycleInstanceRef = Value
        End Set
    End Property

    Friend ReadOnly Property keyWordValues() As KeyValueList
        Get
            Return _keyWordValues
        End Get
    End Property

    Friend ReadOnly Property PositionSolutionNamesList() As KeyValueList
        Get
            Return _positionSolutionNames
        End Get
    End Property

    Friend ReadOnly Property commandDataForCycle() As KeyValueList
        Get
            Return _commandDataForCycle
        End Get
    End Property

    Friend Property codeBetweenCyclesVariables() As KeyValueList
        Get
            Return _codeBetweenCyclesVariables
        End Get
        Set(ByVal Value As KeyValueList)
            _codeBetweenCyclesVariables = Value
        End Set
    End Property


    Friend Property codeBetweenCyclesFields() As FieldDataContainer
        Get
            Return _codeBetweenCyclesFields
        End Get
        Set(ByVal Value As FieldDataContainer)
            _codeBetweenCyclesFields = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the number of the cycle instance inside the original code.
    ''' This is needed when a cycle instance is moved.
    ''' </summary>
    ''' <value></value>
    Friend ReadOnly Property OriginalInstanceNumber() As Integer
        Get
            Return _originalCycleInstanceNumber
        End Get
    End Property

    Friend Property DoNotRunCycle() As Boolean
        Get
            Return _doNotRunCycle
        End Get
        Set(ByVal Value As Boolean)
            _doNotRunCycle = Value
        End Set
    End Property

#End Region 'Private Properties


    '___ Public Methods _____________________________________________________

    '___ Private Methods ____________________________________________________
#Region " Private Methods "

#Region " ICloneable "

    Friend Function Clone() As Object

        Dim tmpCycleInstance As CycleInstance
        Dim newVariableList As New KeyValueList()

        ' The clone shares cycleCodeReference, keyword values, command data and cycle variables
        ' with this instance. Only variableList is copied and blockId carried over. Initial
        ' settings, variable fields, cycleInstanceRef, the between-cycle lists, position solution
        ' names and DoNotRunCycle start as Nothing or False in the clone.
        tmpCycleInstance = New CycleInstance(cycleCodeReference, variableList, _keyWordValues, _commandDataForCycle, _cycleVariableList, _originalCycleInstanceNumber)

        'Clone the variables from the cycleinstance.
        If Not variableList Is Nothing Then
            For i As Integer = 0 To variableList.Count - 1
                Dim objvar As DictionaryEntry = variableList.Item(i)

                '   the item clone the reference, parameter key and value.
                Dim variableKey As String = CStr(objvar.Key)
                ' The copy holds values as String, so a non-string value comes back converted by
                ' CStr.
                Dim value As String = CStr(objvar.Value)
                ' A duplicate key is logged and aborts the clone with CollectionException, so no
                ' partly copied instance is returned.
                If newVariableList.Add(variableKey, value) = -1 Then
                    _log.Error("Clone: It is not possible to create a variableList with the cloned objects, duplicate key in keyValueList")
                    Throw New CollectionException(CollectionExceptionType.insertFailed, "It is not possible to copy the cycle instance!")
                End If
            Next
        End If

        ' This replaces the list the constructor stored, which is still the original one, so edits
        ' to the clone's variables do not reach this instance.
        tmpCycleInstance.variableList = newVariableList
        tmpCycleInstance.blockId = blockId
        Return tmpCycleInstance
    End Function

    ''' <summary>
    ''' Clone is Friend, so outside this assembly cloning is available only through ICloneable.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function

#End Region

#Region " Variables "

    ''' <summary>
    ''' Returns the value of the variable if it exists, otherwise Nothing is returned.
    ''' </summary>
    ''' <param name="variableName">the name of the variable.</param>
    ''' <returns></returns>
    Friend Function GetVariableValue(ByVal variableName As String) As String

        If variableList Is Nothing Then
            Return Nothing
        End If

        ' Once variableList exists, cycleCodeReference and its variableFields must be set, since
        ' the field lookup below dereferences both.
        Dim strVariableValue As String
        '' Get datatype to see if the variableValue is FloatrageValue
        ' See if this part contains a float rage value
        Dim field As DataClassifierBase = cycleCodeReference.variableFields.GetField(variableName)

        ' Every comma becomes a dot on each read, so "2,5" becomes "2.5". The stored value keeps
        ' its commas.
        If ((Not field Is Nothing) AndAlso (TypeOf field.Value Is FloatRangeValue)) Then
            ' If the field type is FloatRange then replace every "," with ".". The replacement is done every time
            ' The variable value is retrieved to ensure that a "," doesn't appear in the value.
            strVariableValue = CStr(variableList.ItemValue(variableName))
            If Not strVariableValue Is Nothing Then
                strVariableValue = strVariableValue.Replace(",", ".")
            End If
        Else
            ' The field type isn't FloatRange, simply return the value of the variable
            strVariableValue = CStr(variableList.ItemValue(variableName))
        End If


        'In case the variabel value is Nothing but the field class (that is defined by the xml) allow the value - Then return an empty string
        If (strVariableValue Is Nothing) AndAlso (field IsNot Nothing) AndAlso (field.Value.AllowUndefined = True) Then

            ' Returning "" rather than Nothing lets callers tell a variable whose field allows an
            ' undefined value from one that is missing or whose field does not allow it.
            strVariableValue = ""
        End If

        Return strVariableValue

    End Function

    ''' <summary>
    '''  Gets the value of the variable in code before user cycles. If the variable don't exist in code before user cycle 
    '''  Return nothing
    ''' </summary>
    ''' <param name="variableName">The name of the variable</param>
    ''' <returns></returns>
    ''' <remarks>If the variable don't exist in code before user cycle Return nothing</remarks>
    Friend Function GetVariableValueForCodeBetweenCycles(ByVal variableName As String) As String

        If _codeBetweenCyclesVariables Is Nothing Then
            Return Nothing
        Else
            Return CStr(_codeBetweenCyclesVariables.ItemValue(variableName))
        End If
    End Function

    ''' <summary>
    '''  Gets the value of the variable in code for a cycle. If the variable don't exist in code for the cycle 
    '''  Return nothing
    ''' </summary>
    ''' <param name="variableName">The name of the variable</param>
    ''' <returns></returns>
    ''' <remarks>If the variable don't exist in code for the cycle Return nothing</remarks>
    Friend Function GetCycleVariableValue(ByVal variableName As String) As String


        If _cycleVariableList Is Nothing Then
            Return Nothing
        Else

            Return CStr(_cycleVariableList.ItemValue(variableName))
        End If
    End Function

#End Region

    Friend Function GetKeyWordValue(ByVal keyWordName As String) As String
        ' Unlike the variable getters, this has no Nothing guard, so the keyword list given to the
        ' constructor must not be Nothing.
        Return CStr(_keyWordValues.ItemValue(keyWordName))
    End Function

#Region " Variables (add) "

    ''' <summary>
    ''' Function that Adds a variable value to the variableList, and updates the list if the list has previous been initiated.
    ''' If the function succeds it will return true. If the key for the variable already exist it will return false. 
    ''' </summary>
    ''' <param name="key">Name of the variable</param>
    ''' <param name="value">Value that should be added to the list.</param>
    ''' <returns></returns>
    Friend Function AddVariableValueInVariableList(ByVal key As String, ByVal value As String) As Boolean

        ' The list is created on first add, so an instance built with no variables can still take
        ' them.
        If _variableList Is Nothing Then
            ' If variable list is not initiated to create a new one.
            _variableList = New KeyValueList()
        End If

        ' A duplicate key leaves the existing value unchanged and returns False. To overwrite, use
        ' ItemValue instead, as AddPositionSolutionsNames does.
        If _variableList.Add(key, value) = -1 Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region

#End Region 'Private Methods

#Region " Custom Command "

    Friend Function GetCustCommandBranch(ByVal custCommandId As String, ByVal currentCycle As Integer, _
    ByRef evaluationInformation As CustomCommand.evaluationInfo _
    ) As CustomCommandBranch

        Return _cycleCodeReference.GetCustomCommandBranch(custCommandId, currentCycle, evaluationInformation)
    End Function

#End Region 'Custom Command 

#Region " New position solution optimization "


    ''' <summary>
    ''' Checks if the field-solutionName combination exist. If it do so, the solution name in the current afield
    ''' is changed from the first field, ex:<br/>
    ''' The cycle instance contains a positionfield, and the value is "Pos1:1_1.2". Then the cycle instance contain
    ''' a peptide field with the pos1:1_1.2 solutionname. Instead the peptide field has the value "P1". 
    ''' </summary>
    ''' <param name="fieldId">The field id of the field that are going to be checked</param>
    ''' <param name="solutionName">The solution name that is going to be used</param>
    ''' <remarks>This is a method which is used to optimise the creation of new position</remarks>
    Friend Sub AddPositionSolutionsNames(ByVal fieldId As String, ByVal solutionName As String)

        'Try to add the combination
        Dim ordinal As Integer = _positionSolutionNames.Add(fieldId, solutionName)

        'If it already exists, then update the value of the key
        If ordinal < 0 Then
            ' A negative ordinal means the field is already listed, and its value is overwritten.
            ' Adding F1 with S1 and then with S2 leaves F1 mapped to S2.
            _positionSolutionNames.ItemValue(fieldId) = solutionName
        End If

    End Sub

    ''' <summary>
    ''' Reset the positionfield listen, so it can be used for a new position.
    ''' </summary>
    ''' <remarks>This is a method which is used to optimise the creation of new position</remarks>
    Friend Sub ResetPositionSolutionNamesList()

        ' This is the only place the list is created. It must run once before
        ' AddPositionSolutionsNames, which otherwise dereferences Nothing, and each reset drops
        ' all earlier field and solution pairs.
        _positionSolutionNames = Nothing
        _positionSolutionNames = New KeyValueList

    End Sub


    ''' <summary>
    ''' Update the position information with the correct position
    ''' </summary>
    ''' <param name="fieldId">Fieldid in questions</param>
    ''' <param name="position">New position information</param>
    ''' <remarks></remarks>
    Friend Sub UpdateWithPositions(ByVal fieldId As String, ByVal position As String)
        ' The variable list is checked first, so a field present in both lists is updated there
        ' only, and a field in neither is ignored without error. _variableList must not be
        ' Nothing, and _codeBetweenCyclesVariables must not be Nothing whenever the field is
        ' absent from _variableList.
        If _variableList.IndexOf(fieldId) > -1 Then
            _variableList.ItemValue(fieldId) = position
        ElseIf _codeBetweenCyclesVariables.IndexOf(fieldId) > -1 Then
            _codeBetweenCyclesVariables.ItemValue(fieldId) = position
        End If
    End Sub

#End Region 'New position solution optimization

End Class
#End Region 'CycleInstance
