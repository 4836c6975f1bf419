' Reads an INI-style chip definition file into named text sections, takes settings from its CONFIG
' section, and builds a case-insensitive collection of Method objects from every section whose
' name ends in ":METHOD". If CONFIG names an alias chip, that file's sections fill in any sections
' the chip file lacks, and the alias's own default contact time, flow and method take part in
' choosing defaults. The constructor drives everything through LoadSections, GetKey and
' GetBooleanKey. Each failure is raised as an ImmobilizationException whose type names the step
' that failed.
Imports System.Text.RegularExpressions
Imports System
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports System.IO
Imports System.Text

Friend Class Chip

    Private Const _CAN_BE_IMMOBILIZED As String = "CanBeImmoblized"

    Private _CONFIG_SECTION As String = "CONFIG"
    Private _DISPLAYNAME_KEY As String = "DisplayName"
    Private _ALIAS_KEY As String = "UseSameDefinitionAsChip"
    Private _DEFAULT_METHOD_KEY As String = "DefaultMethod"
    Private _DEFAULT_LIGANDCONTACTTIME_KEY As String = "DefaultLigandContactTime"
    Private _DEFAULT_LIGANDFLOW_KEY As String = "DefaultLigandFlow"
    Private _ALLOWPRECONC_KEY As String = "AllowPreConc"

    ''' <summary>
    ''' Compared against upper-cased section names, so ":Method" or ":method" also mark a method
    ''' section.
    ''' </summary>
    Private _METHOD_SECTION_SUFFIX As String = ":METHOD"
    Private _fileName As String
    ''' <summary>
    ''' Stays empty when the chip file names no alias.
    ''' </summary>
    Private _useAliasFileName As String = ""

    Private _name As String
    Private _displayName As String
    Private _defaultMethod As String
    Private _defaultLigandContactTime As Integer
    Private _defaultLigandFlow As Integer
    Private _allowPreConc As Boolean
    Private _canBeImmobilized As Boolean

    ''' <summary>
    ''' Keyed by method name, ignoring case; index 0 serves as the fallback default method.
    ''' </summary>
    Private _methods As OrderedCollection

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return _displayName
        End Get
    End Property

    Public ReadOnly Property AllowPreConc() As Boolean
        Get
            Return _allowPreConc
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when there are no methods, and the first method when the stored default name
    ''' is not a key.
    ''' </summary>
    Public ReadOnly Property DefaultMethod As Method
        Get
            If _methods.Count <= 0 Then
                Return Nothing
            End If

            If _methods.ContainsKey(_defaultMethod) Then
                Return CType(_methods(_defaultMethod), Method)
            Else
                Return CType(_methods(0), Method)
            End If
        End Get
    End Property

    Public ReadOnly Property DefaultLigandContactTime() As Integer
        Get
            Return _defaultLigandContactTime
        End Get
    End Property

    Public ReadOnly Property DefaultLigandFlow() As Integer
        Get
            Return _defaultLigandFlow
        End Get
    End Property

    Public ReadOnly Property Methods() As OrderedCollection
        Get
            Return _methods
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return _fileName
        End Get
    End Property

    Public ReadOnly Property AliasFileName() As String
        Get
            Return _useAliasFileName
        End Get
    End Property

    Public ReadOnly Property CanBeImmobilized() As Boolean
        Get
            Return _canBeImmobilized
        End Get
    End Property

    ''' <summary>
    ''' Steps run in order: DisplayName must exist in the chip's own CONFIG before merging, then the
    ''' alias is merged, then defaults are resolved, then methods are built.
    ''' </summary>
    Public Sub New(ByVal fileName As String)
        Dim sections As OrderedCollection = LoadSections(fileName)
        Dim section As String
        Dim defaultMethod As String = Nothing

        _name = System.IO.Path.GetFileNameWithoutExtension(fileName)
        _fileName = fileName

        _displayName = GetKey(sections, _CONFIG_SECTION, _DISPLAYNAME_KEY)

        ' A missing key allows preconcentration. After trimming and upper-casing, a value starting
        ' with F, N or 0 disables it, so "no" and "0" give False while "yes" or "1" give True.
        Dim allowPreConcString As String = GetKey(sections, _CONFIG_SECTION, _ALLOWPRECONC_KEY, "True")
        allowPreConcString = allowPreConcString.Trim().ToUpper()
        If allowPreConcString.StartsWith("F") OrElse allowPreConcString.StartsWith("N") OrElse allowPreConcString.StartsWith("0") Then
            _allowPreConc = False
        Else
            _allowPreConc = True
        End If


        Dim useSameDefinitionAsChip As String = GetKey(sections, _CONFIG_SECTION, _ALIAS_KEY, "")
        Dim useSameDefinitionAsSections As New OrderedCollection
        useSameDefinitionAsChip = useSameDefinitionAsChip.Trim()

        Try
            If useSameDefinitionAsChip <> "" Then
                ' The alias is a bare chip name that gets this file's directory and extension, so
                ' "dir\A.chp" with alias "B" loads "dir\B.chp".
                useSameDefinitionAsChip = Path.GetDirectoryName(fileName) & Path.DirectorySeparatorChar & useSameDefinitionAsChip & Path.GetExtension(fileName)
                _useAliasFileName = useSameDefinitionAsChip
                useSameDefinitionAsSections = LoadSections(useSameDefinitionAsChip)
                For Each section In useSameDefinitionAsSections.Keys
                    If Not sections.ContainsKey(section) Then
                        sections.Add(section, useSameDefinitionAsSections.Item(section))
                    End If
                Next

                _fileName = useSameDefinitionAsChip

                'Default method from the alias chip should be fetched here
                defaultMethod = GetKey(useSameDefinitionAsSections, _CONFIG_SECTION, _DEFAULT_METHOD_KEY, Nothing)
            End If
        Catch ex As Exception
            ' Any failure while loading the alias, including LoadSections' own exceptions, is
            ' wrapped with both file names.
            Throw New ImmobilizationException(ImmobilizationExceptionType.FailedToLoadAliasFileData, New String() {"AliasFile=" & useSameDefinitionAsChip, "Referred from: " & fileName}, ex)
        End Try

        Dim defaultCT As String = GetKey(sections, _CONFIG_SECTION, _DEFAULT_LIGANDCONTACTTIME_KEY, Nothing)
        ' The own-file value is passed as the default, so the alias value wins when present; with
        ' no alias the empty collection simply returns the own value.
        defaultCT = GetKey(useSameDefinitionAsSections, _CONFIG_SECTION, _DEFAULT_LIGANDCONTACTTIME_KEY, defaultCT)
        If defaultCT Is Nothing Then
            Throw New ImmobilizationException(ImmobilizationExceptionType.MissingDefaultContactTimeInChipFile, New String() {fileName, useSameDefinitionAsChip})
        Else
            ' CInt raises its own exception on non-numeric or empty text; that exception is not
            ' wrapped.
            _defaultLigandContactTime = CInt(defaultCT)
        End If

        Dim defaultFlow As String = GetKey(sections, _CONFIG_SECTION, _DEFAULT_LIGANDFLOW_KEY, Nothing)
        defaultFlow = GetKey(useSameDefinitionAsSections, _CONFIG_SECTION, _DEFAULT_LIGANDFLOW_KEY, defaultFlow)
        If defaultFlow Is Nothing Then
            Throw New ImmobilizationException(ImmobilizationExceptionType.MissingDefaultFlowInChipFile, New String() {fileName, useSameDefinitionAsChip})
        Else
            _defaultLigandFlow = CInt(defaultFlow)
        End If

        ' Read from the merged sections, whose CONFIG is always this file's, so only this file can
        ' turn immobilization off.
        _canBeImmobilized = GetBooleanKey(sections, _CONFIG_SECTION, _CAN_BE_IMMOBILIZED, True)

        _methods = New OrderedCollection(StringComparer.InvariantCultureIgnoreCase)
        For Each section In sections.Keys
            If section.ToUpper.EndsWith(_METHOD_SECTION_SUFFIX) Then
                ' Cuts the eight-character suffix and trims, so "Amine:Method" gives method name
                ' "Amine".
                Dim methodName As String = section.Remove(section.Length - _METHOD_SECTION_SUFFIX.Length, _METHOD_SECTION_SUFFIX.Length).Trim
                Dim definition As String = CType(sections(section), String)
                Dim method As Method
                Try
                    method = New Method(methodName, False, definition)
                Catch ex As Exception
                    Throw New ImmobilizationException(ImmobilizationExceptionType.FailedToLoadMethodFromChipFile, New String() {_name, _fileName, methodName}, ex)
                End Try
                _methods.Add(methodName, method)
            End If
        Next

        ' With no methods _defaultMethod stays Nothing and DefaultMethod returns Nothing.
        If _methods.Count > 0 Then
            If defaultMethod Is Nothing Then
                defaultMethod = CType(_methods(0), Method).Name
            End If
            ' Priority is this file's DefaultMethod key, then the alias's DefaultMethod key, then
            ' the first method built.
            _defaultMethod = GetKey(sections, _CONFIG_SECTION, _DEFAULT_METHOD_KEY, defaultMethod)
            If Not _methods.ContainsKey(_defaultMethod) Then
                Throw New ImmobilizationException(ImmobilizationExceptionType.TheSpecifiedDefaultMethodDoesNotExist, New String() {_fileName, _defaultMethod})
            End If
        End If
        _fileName = fileName
    End Sub

    ''' <summary>
    ''' Reads as Windows-1252 and trims every line. A line starting with "[" opens a section, and
    ''' its closing bracket is optional. Body lines are joined with LF and stored under the section
    ''' name, ignoring case. Blank lines are kept as empty lines.
    ''' </summary>
    Public Function LoadSections(ByVal fileName As String) As OrderedCollection
        Dim sections As New OrderedCollection(StringComparer.InvariantCultureIgnoreCase)
        Dim currentSection As String = Nothing
        Dim line As String
        Dim lineBuffer As StringBuilder = Nothing
        Dim sr As StreamReader

        Try
            sr = New StreamReader(fileName, Encoding.GetEncoding(1252))
        Catch ex As Exception
            Throw New ImmobilizationException(ImmobilizationExceptionType.FailedToOpenChipFile, New String() {fileName}, ex)
        End Try

        Try
            Do
                line = sr.ReadLine()
                If line Is Nothing Then
                    Exit Do
                End If

                line = line.Trim()
                If line.StartsWith("[") Then
                    If currentSection IsNot Nothing Then
                        ' A section's text is stored only when the next header appears; the last
                        ' section is stored after the loop.
                        sections.Add(currentSection, lineBuffer.ToString())
                    End If

                    currentSection = line.Substring(1)
                    If currentSection.EndsWith("]") Then
                        currentSection = currentSection.Substring(0, currentSection.Length - 1)
                    End If

                    currentSection = currentSection.Trim()

                    lineBuffer = New StringBuilder

                Else
                    ' Lines starting with ";" or "!" are comments, and lines before the first
                    ' header are dropped.
                    If line.StartsWith(";") OrElse line.StartsWith("!") Then
                        Continue Do
                    End If

                    If currentSection Is Nothing Then
                        Continue Do
                    End If

                    lineBuffer.Append(line)
                    lineBuffer.Append(ControlChars.Lf)
                End If
            Loop

            If currentSection IsNot Nothing Then
                sections.Add(currentSection, lineBuffer.ToString())
            End If
        Catch ex As Exception
            Throw New ImmobilizationException(ImmobilizationExceptionType.FailedToReadChipFile, New String() {fileName}, ex)
        Finally
            ' Closed in Finally so the file is released even when reading fails.
            sr.Close()
        End Try

        Return sections
    End Function

    ''' <summary>
    ''' Used for required keys: a missing section or key raises MissingKeyInFile naming _fileName,
    ''' which may be the alias during construction.
    ''' </summary>
    Public Function GetKey(ByVal sectionCollection As OrderedCollection, ByVal sectionName As String, ByVal key As String) As String
        Dim value As String = GetKey(sectionCollection, sectionName, key, Nothing)
        If value Is Nothing Then
            Throw New ImmobilizationException(ImmobilizationExceptionType.MissingKeyInFile, New String() {_fileName, "[" & sectionName & "]", key})
        Else
            Return value
        End If
    End Function

    ''' <summary>
    ''' With Multiline, "^" matches each line start, and the first matching line wins. The key must
    ''' be followed only by optional whitespace and "=", so body "DefaultLigandFlow = 5" yields "5".
    ''' A present but empty value returns "" rather than defaultValue.
    ''' </summary>
    Public Function GetKey(ByVal sectionCollection As OrderedCollection, ByVal sectionName As String, ByVal key As String, ByVal defaultValue As String) As String
        If Not sectionCollection.ContainsKey(sectionName) Then
            Return defaultValue
        Else
            Dim m As Match = System.Text.RegularExpressions.Regex.Match(CStr(sectionCollection(sectionName)), "^\s*" & System.Text.RegularExpressions.Regex.Escape(key) & "\s*=[ \t]*(?<value>.*)", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If m.Success Then
                Return m.Groups("value").ToString()
            Else
                Return defaultValue
            End If
        End If
    End Function

    ''' <summary>
    ''' Applies the same F/N/0 rule as AllowPreConc; an empty value counts as True, and a missing
    ''' key returns defaultValue.
    ''' </summary>
    Public Function GetBooleanKey(ByVal sectionCollection As OrderedCollection, ByVal sectionName As String, ByVal key As String, ByVal defaultValue As Boolean) As Boolean
        Dim s As String = GetKey(sectionCollection, sectionName, key, Nothing)
        If s Is Nothing Then
            Return defaultValue
        Else
            s = s.Trim().ToLower()
            If s.StartsWith("f") OrElse s.StartsWith("n") OrElse s.StartsWith("0") Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Shows the chip by its display name, for example in lists.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _displayName
    End Function

End Class
