Imports System.Text
Imports Solrato.S200.SharedModules
''' <summary>
''' Represents a version of a published procedure.
''' </summary>
''' <remarks>
''' Instances of this class are only kept inside the instance that represents the published procedure itself.
''' </remarks>
Public NotInheritable Class PublishedProcedureVersionItem


#Region " Fields "

    'Items that are read from the file
    Private _type As PublishedProcedureVersionType
    ''' <summary>
    ''' Every field below except the two templates is written by Save as one tab-separated
    ''' VersionInfo record and read back by Open.
    ''' </summary>
    Private _version As Integer
    Private _effectiveDate As Date
    Private _publishedBy As String
    Private _publishedDate As Date
    Private _comment As String
    Private _runTemplate As New Template
    Private _evaluationTemplate As New Template
    ''' <summary>
    ''' Each new instance gets a fresh GUID. Open replaces it only when the record has a GUID
    ''' field, so a record without one gets a different GUID on every read.
    ''' </summary>
    Private _versionGuid As String = System.Guid.NewGuid.ToString() 'This is only used when creating new version (new GUID)
    ''' <summary>
    ''' Status reports _fixStatus only when it is Inactive or Canceled, and SetStatus never
    ''' touches it, so a version constructed as non-Publish stays Canceled whatever the
    ''' collection sets.
    ''' </summary>
    Private _fixStatus As PublishedProcedureVersionStatus
    Private _dynamicStatus As PublishedProcedureVersionStatus

#End Region


#Region " Constructor "

    ''' <summary>
    ''' Creates an empty instance of the class that represents a published like cancelation version, inactive publish and so on.
    ''' The Open method should be called to read properties from file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        'Do nothing
    End Sub

    ''' <summary>
    ''' Creates an instance of the class that represents a published procedure for the default working storage.
    ''' </summary>
    ''' <param name="versionNumber">The version number of published procedure</param>
    ''' <param name="type"></param>
    ''' <param name="effectiveDate"></param>
    ''' <param name="comment"></param>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(ByVal versionNumber As Integer, ByVal type As PublishedProcedureVersionType, ByVal effectiveDate As DateTime, ByVal comment As String)
        _version = versionNumber
        _effectiveDate = effectiveDate
        _comment = comment
        _type = type
        'If still not activated caclulate the status
        If _type = PublishedProcedureVersionType.Publish Then
            ' EffectiveDate has its time stripped while Now keeps it, so a version effective
            ' today is Active at once; any later date gives Approved.
            If EffectiveDate <= Now Then
                _dynamicStatus = PublishedProcedureVersionStatus.Active
            Else
                _dynamicStatus = PublishedProcedureVersionStatus.Approved
            End If
        Else
            'Hard status
            _fixStatus = PublishedProcedureVersionStatus.Canceled
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Gets the version number of the procedure.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Version() As String
        Get
            ' Cancel versions show no number, although Save still writes the stored integer.
            If Me._type = PublishedProcedureVersionType.Cancel Then
                Return ""
            Else
                Return _version.ToString
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the new effective date of the procedure.
    ''' The returned date is rounded down to nearest date (00:00am the same day).
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property EffectiveDate() As Date
        Get
            ' Only this getter drops the time; Save writes the full _effectiveDate, time
            ' included.
            Return _effectiveDate.Date
        End Get
    End Property

    ''' <summary>
    ''' Gets the version type of the published procedure version.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Type() As PublishedProcedureVersionType
        Get
            Return _type
        End Get
    End Property

    ''' <summary>
    ''' Gets the name of the user that ha do published this version or 
    ''' Empty string is no one has done the publish.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property PublishedBy() As String
        Get
            Return _publishedBy
        End Get
    End Property

    ''' <summary>
    ''' Gets the date that version was published or 
    ''' Undefined date if no has been published.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property PublishedDate() As DateTime
        Get
            Return _publishedDate
        End Get
    End Property

    ''' <summary>
    ''' Gets the comment the user gave for this version. 
    ''' </summary>
    ''' <remarks>May be empty string.</remarks>
    Public ReadOnly Property Comment() As String
        Get
            Return _comment
        End Get
    End Property

    ''' <summary>
    ''' Gets the Run task's Template.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property RunTemplate() As Template
        Get
            Return _runTemplate
        End Get
    End Property

    ''' <summary>
    ''' Gets the Evaluation task's template.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property EvaluationTemplate() As Template
        Get
            Return _evaluationTemplate
        End Get
    End Property

    ''' <summary>
    ''' Gets the published procedure unique identfier (GUID).
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property GUID() As String
        Get
            Return _versionGuid
        End Get
    End Property

    ''' <summary>
    ''' Gets the current status of the published procedure.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Status() As PublishedProcedureVersionStatus
        Get
            'Check if it is hard coded status
            If _fixStatus = PublishedProcedureVersionStatus.Inactive OrElse _fixStatus = PublishedProcedureVersionStatus.Canceled Then
                ' A fixed Inactive or Canceled outranks anything set through SetStatus.
                Return _fixStatus
            Else
                'Dynamic status
                Return _dynamicStatus
            End If
        End Get
    End Property

    '-------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' This method are just need when the template reuse
    ''' </summary>
    ''' <param name="newPublishedBy"></param>
    ''' <remarks></remarks>
    Friend Sub SetPublishedBy(ByVal newPublishedBy As String)
        _publishedBy = newPublishedBy
    End Sub

    ''' <summary>
    ''' This method are just need when the template reuse
    ''' </summary>
    ''' <param name="newPublishedDate"></param>
    ''' <remarks></remarks>
    Friend Sub SetPublishedDate(ByVal newPublishedDate As Date)
        _publishedDate = newPublishedDate
    End Sub

    ''' <summary>
    ''' This method are just need when the template reuse
    ''' </summary>
    ''' <param name="newRunTemplate"></param>
    ''' <remarks></remarks>
    Friend Sub SetRunTemplate(ByVal newRunTemplate As Template)
        _runTemplate = newRunTemplate
    End Sub

    ''' <summary>
    ''' This method are just need when the template reuse
    ''' </summary>
    ''' <param name="newEvaluationTemplate"></param>
    ''' <remarks></remarks>
    Friend Sub SetEvaluationTemplate(ByVal newEvaluationTemplate As Template)
        _evaluationTemplate = newEvaluationTemplate
    End Sub

    ''' <summary>
    ''' Only when the included published procedure setting that force another procedure then this method will be called
    ''' </summary>
    ''' <param name="newStatus"></param>
    ''' <remarks></remarks>
    Friend Sub SetStatus(ByVal newStatus As PublishedProcedureVersionStatus)
        ' Only the dynamic status changes; while Status reports a fixed Inactive or Canceled
        ' this call has no visible effect.
        _dynamicStatus = newStatus
    End Sub

    ''' <summary>
    ''' Writes the properties for this version of the procedure to an existing stream.
    ''' </summary>
    ''' <param name="storageHandle">Working storage file handle</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function Save(ByVal storageHandle As Integer) As Integer

        'Caster the properties to string
        Dim textProperty As New StringBuilder

        ' The record is key=value pairs joined by tabs, in any order. Nothing is escaped: Open
        ' splits on every tab and on the first '=' of each field, so values must not contain
        ' a tab.
        textProperty.Append("Version=")
        textProperty.Append(_version.ToString)
        textProperty.Append(CChar(vbTab))

        textProperty.Append("Type=")
        textProperty.Append(_type.ToString)
        textProperty.Append(CChar(vbTab))

        textProperty.Append("GUID=")
        textProperty.Append(_versionGuid)
        textProperty.Append(CChar(vbTab))

        textProperty.Append("Status=")
        ' The computed Status is written, not the two status fields. Open puts it back through
        ' SetStatus, so after reading it lives in the dynamic status.
        textProperty.Append(Me.Status.ToString)
        textProperty.Append(CChar(vbTab))

        textProperty.Append("EffectiveDate=")
        ' OLE Automation date with the invariant culture, so the decimal separator is always
        ' '.', which Val in Open reads regardless of culture. Example: noon is stored as the
        ' day number plus .5.
        textProperty.Append(_effectiveDate.ToOADate.ToString(System.Globalization.CultureInfo.InvariantCulture))
        textProperty.Append(CChar(vbTab))

        textProperty.Append("PublishedBy=")
        textProperty.Append(_publishedBy.ToString)
        textProperty.Append(CChar(vbTab))

        textProperty.Append("PublishedDate=")
        textProperty.Append(_publishedDate.ToOADate.ToString(System.Globalization.CultureInfo.InvariantCulture))
        textProperty.Append(CChar(vbTab))

        textProperty.Append("Comment=")
        textProperty.Append(_comment.ToString)

        'Write them to stream
        Dim textInformation As String = HashKeyManager.AddHashToString(textProperty.ToString)
        ' The stream names VersionInfo, Run and Evaluation must match Open. On the first
        ' non-zero code the method returns at once, and the streams already written stay as
        ' they are.
        Dim returnValue As Integer = Bdata2.dStmSave(storageHandle, "VersionInfo", textInformation, textInformation.Length)
        If returnValue <> 0 Then
            Return returnValue
        End If

        'Write the run template 
        returnValue = _runTemplate.Save(storageHandle, "Run")
        If returnValue <> 0 Then
            Return returnValue
        End If

        'Write the evaluation template
        returnValue = _evaluationTemplate.Save(storageHandle, "Evaluation")
        If returnValue <> 0 Then
            Return returnValue
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Reads the properties for this version of the procedure from an existing stream.
    ''' </summary>
    ''' <param name="storageHandle">Working storage file handle</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Open(ByVal storageHandle As Integer, ByVal performHashVerification As Boolean) As Integer

        Dim returnValue As Integer
        'Read the properties of this version from the file
        Dim size As Integer
        returnValue = Bdata2.dStmGetSize(storageHandle, "VersionInfo", size)
        Dim buffer As String = Space(size)
        returnValue = Bdata2.dStmLoad(storageHandle, "VersionInfo", buffer, buffer.Length, size)
        If returnValue <> 0 Then
            Return returnValue
        End If

        ' Trimmed to the length reported by the load call before the hash is removed.
        buffer = buffer.Substring(0, size)
        buffer = HashKeyManager.RemoveHashFromString(buffer, performHashVerification)
        Dim keys() As String = buffer.Split(vbTab.ToCharArray)

        Dim item As String
        For Each item In keys

            ' Only the first '=' separates key and value; a field without '=' is skipped,
            ' leaving its member unchanged.
            Dim itemKeys() As String = item.Split("=".ToCharArray, 2)
            If itemKeys.Length = 2 Then

                Dim key As String = itemKeys(0)
                Dim data As String = itemKeys(1)

                ' Keys match case-insensitively. Unknown keys are ignored, and a missing key
                ' leaves the member at its current value.
                Select Case key.ToUpper

                    Case "Comment".ToUpper
                        _comment = data

                    Case "Version".ToUpper
                        ' CType throws on a non-numeric version, and the exception leaves
                        ' Open.
                        _version = CType(data, Integer)

                    Case "Status".ToUpper
                        'use to support older file version
                        If data = "Cancelled" Then
                            data = "Canceled"
                        End If
                        ' The value goes to the dynamic status; Open never changes _fixStatus.
                        SetStatus(CType([Enum].Parse(GetType(PublishedProcedureVersionStatus), data), PublishedProcedureVersionStatus))

                    Case "EffectiveDate".ToUpper
                        ' Val returns 0 for text it cannot read, which converts to the OLE
                        ' Automation base date.
                        _effectiveDate = Date.FromOADate(Val(data))

                    Case "PublishedBy".ToUpper
                        _publishedBy = data

                    Case "PublishedDate".ToUpper
                        _publishedDate = Date.FromOADate(Val(data))

                    Case "GUID".ToUpper
                        _versionGuid = data

                    Case "Type".ToUpper
                        _type = CType([Enum].Parse(GetType(PublishedProcedureVersionType), data), PublishedProcedureVersionType)

                End Select

            End If

        Next


        'Read the run template template 
        _runTemplate = New Template
        returnValue = _runTemplate.Open(storageHandle, "Run", performHashVerification)
        If returnValue <> 0 Then
            Return returnValue
        End If

        'Read the evaluation template
        _evaluationTemplate = New Template
        returnValue = _evaluationTemplate.Open(storageHandle, "Evaluation", performHashVerification)
        If returnValue <> 0 Then
            Return returnValue
        End If


        Return 0

    End Function

End Class
