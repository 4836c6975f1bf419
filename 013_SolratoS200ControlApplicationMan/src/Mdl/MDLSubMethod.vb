Imports Solrato.Windows.Forms.RackTray
Imports log4net

Namespace Mdl

#Region "MDLSubMethod  ****************************************************"

    ''' <summary>
    ''' MDLSubMethod contains all elements (main lines, procedures, positions, variables, etc)
    ''' defining a sub method within an MDL method.
    ''' </summary>
    Public Class MDLSubMethod

#Region "Private Members  *************************************************"

        Private _mdlMethod As MDLMethod
        Private _name As String
        Private _procedures As Hashtable = New Hashtable
        Private _positions As MDLMethodPositionVariableList = New MDLMethodPositionVariableList
        Private _mainSection As MDLSection
        Private _variables As MDLMethodVariableList = New MDLMethodVariableList
        Private _cmdConfiguration As Control.InstrumentManagement.CommandConfiguration
        Private _needles As NeedlesConfiguration
        Private _substituted As Boolean = False

        Private Shared _log As ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#End Region

#Region "Public Methods and Properties  ***********************************"

#Region "Properties  ***************************************************"

        Public ReadOnly Property MDLMethod() As MDLMethod
            Get
                Return Me._mdlMethod
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return Me._name
            End Get
        End Property

        Public ReadOnly Property MainLines() As String
            Get
                ' This is evaluated anew on every read. It does not run SubstituteVariables(), so
                ' main-section positions and variables are not added to this sub method here.
                Me._mainSection.EvaluateVariables()
                Me._mainSection.EvaluatePositions()
                Return Me.SubstituteVariables(_mainSection.MethodLines)
            End Get
        End Property

        Public ReadOnly Property ProcedureLines() As String
            Get
                Dim lines As String = ""
                ' Positions and variables are registered once, before the first read.
                ' ClearVariables resets this flag.
                If Not _substituted Then
                    SubstituteVariables()
                End If
                ' Hashtable enumeration order is not defined, so procedures may appear in any
                ' order. Each is followed by a line feed.
                For Each proc As MDLProcedure In Me._procedures.Values
                    lines = lines + proc.MethodLines + ControlChars.Lf
                Next
                Return Me.SubstituteVariables(lines)
            End Get
        End Property

        Friend ReadOnly Property Positions() As MDLMethodPositionVariableList
            Get
                Return Me._positions
            End Get
        End Property

#End Region

#Region "Friend Methods  ***********************************************"

        ''' <summary>
        ''' MDLSubMethod object initialization, including usable command configuration, needles and parent MDLMethod
        ''' </summary>
        ''' <param name="mdlMethod">MDLMethod this submethod resides in</param>
        ''' <param name="cmdConfiguration">The CommandConfiguration to use when parsing this submethod</param>
        ''' <param name="name">The name of this submethod</param>
        ''' <param name="mainLines">The main lines of this submethod</param>
        ''' <remarks>
        ''' MDLSubMethod is normally accessed through function calls on its parent MDLMethod
        ''' </remarks>
        Friend Sub New(ByVal mdlMethod As MDLMethod, ByVal cmdConfiguration As Control.InstrumentManagement.CommandConfiguration, needles As NeedlesConfiguration, ByVal name As String, ByVal mainLines As String)
            Me._mdlMethod = mdlMethod
            Me._cmdConfiguration = cmdConfiguration
            Me._needles = needles
            Me._name = name
            Me._mainSection = New MDLSection(cmdConfiguration, needles, mainLines)
        End Sub

        ''' <summary>
        ''' Create a procedure in this sub method
        ''' </summary>
        ''' <param name="name">name of the typical or position calibration procedure</param>
        ''' <param name="methodLines">all lines that belongs to the specified procedure, separated by NewLine</param>
        ''' <returns>New MDLProcedure that is added to the submethod</returns>
        Public Function CreateProcedure(ByVal name As String, ByVal methodLines As String) As MDLProcedure


            Dim proc As MDLProcedure = New MDLProcedure(Me, _cmdConfiguration, _needles, name, methodLines)
            ' Hashtable.Add throws if a procedure of this name already exists, and lookups by name
            ' are case-sensitive.
            Me._procedures.Add(proc.Name, proc)
            Return proc

        End Function


        ''' <summary>
        ''' Use the name to find the procedure in the PDL user kit
        ''' </summary>
        ''' <param name="name">name of the procedure</param>
        ''' <returns>Null if the procedure is not found</returns>
        Public Function GetProcedure(ByVal name As String) As MDLProcedure

            If Me._procedures.ContainsKey(name) Then
                Return CType(Me._procedures(name), MDLProcedure)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Add a String variable that can be substituted by parameterized macros
        ''' </summary>
        ''' <param name="name">name of the variable. Name should not contain leading or trailing spaces. </param>
        ''' <param name="value">string value (can be empty string but not Nothing)</param>
        ''' <remarks>String variables can be referenced as $(name). </remarks>
        Public Sub AddVariable(ByVal name As String, ByVal value As String)
            ' An existing variable is overwritten, so the last value added wins.
            If Me._variables.ContainsVariable(name) Then
                Dim variable As MDLMethodVariable = Me._variables.Item(name)
                variable.Value = value
            Else
                Dim variable As New MDLMethodVariable(name, value)
                Me._variables.Add(variable)
            End If
        End Sub

        ''' <summary>
        ''' Use the variable name to get the method variable 
        ''' </summary>
        ''' <param name="name">name of the method variable. Name should not contain leading or trailing spaces. </param>
        ''' <returns>Null if the variable is not found</returns>
        Public Function GetVariable(ByVal name As String) As MDLMethodVariable
            ' Sub method variables shadow those of the parent method. Nothing comes back when
            ' neither has the name.
            If Me._variables.ContainsVariable(name) Then
                Return Me._variables.Item(name)
            End If
            Return Me._mdlMethod.GetVariable(name)
        End Function

        Public Function GetVariableValue(ByVal name As String) As String
            ' Try method variable name
            Dim variable As MDLMethodVariable = Me.GetVariable(name)
            If variable IsNot Nothing Then Return variable.Value
            ' Try if variable name refers to position defined in Main Lines section
            Dim position = GetPositionVariable(name)
            If position Is Nothing Then
                Throw New MDLException(MDLExceptionType.UndefinedVariable, New String() {name})
            End If
            Return position.Position
        End Function
        ''' <summary>
        ''' Add a post condition position with literal position value
        ''' </summary>
        ''' <param name="name">name of the post condition position. Name should not contain leading or trailing spaces.</param>
        ''' <param name="regionName">In which region shall this position reside. (Default: Reagent). 
        ''' Empty Sipper, Wash, Reagent, Sample, TrayenP1..3, Rack1..N, BasePositionTray1..3</param>
        ''' <param name="content">string value (can be empty string but not Nothing)</param>
        ''' <param name="volume">volume of reagent pooled in this position.</param>
        ''' <param name="pool">Set to True if multiple commands shall share the same position. (Default:False)</param>
        ''' <param name="full">Set to True if the position shall be filled. (Default:False)</param>
        ''' <param name="locked">Set to True if the position shall also be used in subsequent calls to the same sub method. 
        ''' Calls to the subsequent sub method will continue from where this sub method left off. (Default = False)</param>
        ''' <param name="exact">Set to True if exact volume delivery is needed.</param>
        ''' <param name="defaultPosition">Index of default position. (Default:0)</param>
        ''' <param name="saveKey"></param>
        ''' <returns>The MDLMethodPositionVariable created.</returns>
        Public Function AddPositionVariable(ByVal name As String, ByVal regionName As String, ByVal content As String, ByVal volume As Integer, Optional ByVal pool As Boolean = False, Optional ByVal full As Boolean = False, Optional ByVal locked As Boolean = False, Optional ByVal exact As Boolean = False, Optional ByVal defaultPosition As String = "", Optional ByVal saveKey As String = Nothing) As MDLMethodPositionVariable
            ' Zero is allowed. A name already present is merged into the existing position rather
            ' than replaced.
            If (volume < 0) Then
                Throw New MDLException(MDLExceptionType.InvalidVolumeDefinition, {name, volume.ToString})
            End If

            Dim pos As MDLMethodPositionVariable

            If Me._positions.ContainsVariable(name) Then
                pos = Me._positions.Item(name)
                pos.AddToPosition(content, volume, pool, full, locked, exact)
            Else
                pos = New MDLMethodPositionVariable(name, saveKey, Me._name, regionName, content, volume, pool, full, locked, defaultPosition, exact)
                Me._positions.Add(pos)
            End If

            Return pos
        End Function

        ''' <summary>
        ''' Add a post condition position for mixing position
        ''' </summary>
        ''' <param name="name">name of the post condition position. Name should not contain leading or trailing spaces.</param>
        ''' <param name="regionName">In which region shall this position reside. (Default: Reagent). 
        ''' Empty Sipper, Wash, Reagent, Sample, TrayenP1..3, Rack1..N, BasePositionTray1..3</param>
        ''' <param name="content">string value (can be empty string but not Nothing)</param>
        ''' <param name="mixVolume">Mix volume</param>
        ''' <param name="volume">volume of reagent pooled in this position.</param>
        ''' <param name="mixPosition">Set to True if mix is enabled (Default:True)</param>
        ''' <param name="locked">Set to True if the position shall also be used in subsequent calls to the same sub method. 
        ''' Calls to the subsequent sub method will continue from where this sub method left off. (Default = False)</param>
        ''' <param name="defaultPosition">Index of default position. (Default:0)</param>
        ''' <param name="saveKey"></param>
        ''' <returns>The MDLMethodPositionVariable created.</returns>
        Public Function AddPositionVariable(ByVal name As String, ByVal regionName As String, ByVal content As String, ByVal mixVolume As Integer, ByVal volume As Integer, Optional ByVal mixPosition As Boolean = True, Optional ByVal locked As Boolean = False, Optional ByVal defaultPosition As String = "", Optional ByVal saveKey As String = Nothing) As MDLMethodPositionVariable
            ' The used volume may not exceed the mix volume, e.g. mix volume 100 with volume 120
            ' fails. Mix positions are never merged, so a repeated name throws.
            If (volume > mixVolume) Then
                Throw New MDLException(MDLExceptionType.UsedMoreVolumeThanAvailableInMixPosition, {name})
            End If
            If (volume < 0) Then
                Throw New MDLException(MDLExceptionType.InvalidVolumeDefinition, New String() {name, volume.ToString})
            End If
            If (Me._positions.ContainsVariable(name)) Then
                Throw New MDLException(MDLExceptionType.MixPositionVariableNameAlreadyUsed, New String() {name})
            End If

            Dim pos = New MDLMethodPositionVariable(name, saveKey, _name, regionName, content, mixVolume, volume, mixPosition, locked, defaultPosition, False)
            Me._positions.Add(pos)

            Return pos
        End Function

        ''' <summary>
        ''' Add a position from main lines section
        ''' </summary>
        ''' <param name="mdlSectionPosition"></param>
        ''' <returns>MDLMethodPositionVariable</returns>
        Public Function AddPositionVariable(ByVal mdlSectionPosition As MDLSectionPositionVariable) As MDLMethodPositionVariable
            ' UsedVolume is -1 only when the section position never got a volume.
            If (mdlSectionPosition.UsedVolume < 0) Then
                Throw New MDLException(MDLExceptionType.InvalidVolumeDefinition, New String() {mdlSectionPosition.Name})
            End If

            Dim pos As MDLMethodPositionVariable

            pos = Me.GetPositionVariable(mdlSectionPosition.Name)

            ' A position already in this sub method is merged. The parent method's positions are
            ' not consulted for this choice.
            If Me._positions.ContainsVariable(mdlSectionPosition.Name) Then
                pos = Me._positions.Item(mdlSectionPosition.Name)
                pos.AddToPosition(mdlSectionPosition)
            Else
                pos = New MDLMethodPositionVariable(_name, mdlSectionPosition)
                Me._positions.Add(pos)
            End If

            Return pos
        End Function

        ''' <summary>
        ''' Use the variable name to get the position variable
        ''' </summary>
        ''' <param name="name">name of the post condition position. Name should not contain leading or trailing spaces.</param>
        ''' <returns>Null if the variable is not found</returns>
        Public Function GetPositionVariable(ByVal name As String) As MDLMethodPositionVariable
            ' Falls back to the parent method, which may also return Nothing.
            If Me._positions.ContainsVariable(name) Then
                Return Me._positions.Item(name)
            Else
                'Get position from parent method
                Return Me._mdlMethod.GetPositionVariable(name)
            End If
        End Function
        Public Function GetPositionValue(ByVal name As String) As String
            Dim pos = GetPositionVariable(name)
            Return If(pos Is Nothing, Nothing, pos.Position)
        End Function
        Public Sub ReplaceInMainLines(ByVal find As String, ByVal replacement As String, Optional ByVal ignoreCase As Boolean = True)
            ' An empty main section is left as it is.
            If Me._mainSection.MethodLines = "" Then Exit Sub ' No action
            Me._mainSection.ReplaceInLines(find, replacement, ignoreCase)
        End Sub

        Public Sub ClearVariables()
            ' Positions are dropped as well as variables, while procedures and the main section
            ' are kept.
            Me._variables = New MDLMethodVariableList
            Me._positions = New MDLMethodPositionVariableList
            Me._substituted = False
        End Sub

        Public Sub SubstituteVariables()
            ' The flag is cleared first, so if any step throws, ProcedureLines runs this again on
            ' its next read.
            Me._substituted = False
            ' Procedures come first, and only their positions with a defined volume are added.
            For Each proc As MDLProcedure In Me._procedures.Values
                proc.SubstituteVariables(True)
                proc.EvaluatePositions()
                For Each pos As MDLSectionPositionVariable In proc.Positions
                    If pos.IsComplete Then
                        If _log.IsDebugEnabled Then _log.Debug("Create Procedure: adding " & pos.Name & "=" & pos.Definition & " as a submethod position")
                        Me.AddPositionVariable(pos)
                    End If
                Next
            Next

            Me._mainSection.EvaluateVariables()
            Me._mainSection.EvaluatePositions()

            ' Every main-section position is added, so one without a volume throws
            ' InvalidVolumeDefinition.
            For Each pos As MDLSectionPositionVariable In Me._mainSection.Positions
                If _log.IsDebugEnabled Then _log.Debug("Main Lines: adding " & pos.Name & "=" & pos.Definition & " as a submethod position")

                ' On a later call these names already exist, so the same positions go through
                ' AddToPosition again.
                Me.AddPositionVariable(pos)
            Next

            ' Main-section variables are copied last and overwrite any sub method variable of the
            ' same name.
            For Each variable As MDLMethodVariable In Me._mainSection.Variables
                ' Because also passing main method variables with setting up the submethod
                Me.AddVariable(variable.Name, variable.Value)
            Next
            Me._substituted = True
        End Sub


        ''' <summary>
        ''' Substitute the variables into the sublines to create the final sub procedure definition.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' One substitution pass is done for each call.
        ''' - any string referenced as $(name) is first replaced by the value of the sub method's string variable, if any, and if not, the main method's string variable.
        ''' </remarks>
        ''' <param name="lines">Lines to be substituted</param>
        Friend Function SubstituteVariables(ByVal lines As String) As String
            Dim ptr As Integer
            ' Starts as Nothing. Concatenation treats it as empty, so empty input returns an empty
            ' string.
            Dim result As String = Nothing

            ' First replace all string that specify '$' as $$
            lines = lines.Replace("$$", ControlChars.NullChar)

            ' InStr and Mid are 1-based, and InStr returns 0 when nothing is found. Example: "A
            ' $(v) B" with v=5 gives "A 5 B".
            ptr = InStr(lines, "$(")
            Do Until ptr = 0
                'Move any partial string before the '$' into the result
                If ptr > 1 Then
                    result = result & Left(lines, ptr - 1)
                End If

                lines = Mid(lines, ptr + 2)
                ' The name runs to the first ')', so nesting is not supported: "$(a(b))" looks up
                ' "a(b" and leaves ")" in the text.
                ptr = InStr(lines, ")")
                If ptr > 0 Then
                    Dim varName As String = Left(lines, ptr - 1)
                    lines = Mid(lines, ptr + 1)
                    ' Substituted values are not scanned again, so a value containing $(name)
                    ' stays literal.
                    Dim value As String = Me.GetVariableValue(varName)
                    result = result & value
                Else
                    ' A '$(' with no closing ')' is kept verbatim, along with the rest of the
                    ' text.
                    result = result & "$(" & lines
                    lines = ""
                End If

                ptr = InStr(lines, "$(")
            Loop

            result = result & lines

            ' Resolve to the single "$".
            Return result.Replace(ControlChars.NullChar, "$")

        End Function
#End Region

#End Region

    End Class

#End Region

End Namespace
