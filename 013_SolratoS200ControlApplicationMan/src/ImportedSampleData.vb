Option Strict On
Option Explicit On

Imports System.Data.DataTable
Imports System.Data.DataRow

Imports log4net

Imports Solrato.ExceptionManagement

''' <summary>
''' Container for data imported from Sample Information File (.bssx).
''' </summary>
''' <remarks>This class uses typed DataSets.  Hence, it autogenerates tons 
''' of accessor methods in an undocumented design.</remarks>
   ''' <preliminary />
Public Class ImportedSampleData
	#Region " Private Fields "
	Private Shared _log As ILog = LogManager.GetLogger(GetType(ImportedSampleData))

	Private _sampleData As Dictionary(Of String, Dictionary(Of String, String))
	Private _sampleRackName As String
	Private _reagentRackName As String
	#End Region

	#Region " Public Properties "
	''' <summary>Dictionary containing info about position used for each 
	''' command for each assayStep.  Data is stored at
	''' "_sampleData(assayStepName)(commandName_commandInstance)".
	''' <para>To read info for an assay step from the DataTable depiction,
	''' read Position value for the row(s) with:<c><br/>
	''' _ValveSampleTable.Select("Distance=" + (commandInstance - 1) _<br/>
	'''   + " AND Event=" + "'" + commandName + "' " _<br/>
	'''   + " AND AssayStep='" + assayStepName + "'")(i)._</c></para>
	''' </summary>
	Public ReadOnly Property SampleData() As Dictionary(Of String, Dictionary(Of String, String))
		Get
			Return _sampleData
		End Get
	End Property


       ''' <summary>
       ''' Gets the sample rack name read from the general setting "Rack1".
       ''' </summary>
       Public ReadOnly Property SampleRackName() As String
           Get
               Return _sampleRackName
           End Get
       End Property

       ''' <summary>
       ''' Gets the reagent rack name read from the general setting "Rack2".
       ''' </summary>
       Public ReadOnly Property ReagentRackName() As String
           Get
               Return _reagentRackName
           End Get
       End Property

	#End Region

	#Region " Constructors "
	''' <summary>Creates object from provided .bssx file.</summary>
	Public Sub New(ByVal sampleDataFileName As String)
		Dim typedDataTable As New SampleData
		' ReadXml runs outside the Try, so a missing or unreadable file throws out of the
		' constructor.
		typedDataTable.ReadXml(sampleDataFileName)
		_sampleData = New Dictionary(Of String, Dictionary(Of String, String))

		Try
			Dim currentAssayStep As SampleData.AssayStepRow
			Dim currentCommand As SampleData.CommandRow
			Dim currentCommandsADS As Dictionary(Of String, String) = Nothing
			' Enum StartPosition rows for analysis
			For Each currentAssayStep In typedDataTable.AssayStep.Rows
                   If Not _sampleData.ContainsKey(currentAssayStep.AssayStepName) Then
                       currentCommandsADS = New Dictionary(Of String, String)
                       _sampleData.Add(currentAssayStep.AssayStepName, currentCommandsADS)
                   Else
                       currentCommandsADS = _sampleData(currentAssayStep.AssayStepName)
                   End If

				' Enum commands for this analysis
				For Each currentCommand In currentAssayStep.GetCommandRows
					' The key is the command name plus RowNumber - 1, e.g. "Inject" in row 1
					' gives "Inject0". A repeated key throws ArgumentException, which the
					' Catch below handles. The remaining rows and the rack names are then not
					' read.
					currentCommandsADS.Add(currentCommand.CommandName + CStr(currentCommand.RowNumber - 1), _
						currentCommand.Position)
				Next
			Next

			Dim currentGeneralSetting As SampleData.GeneralSettingsRow
			For Each currentGeneralSetting In typedDataTable.GeneralSettings.Rows
				' If a setting is absent, its rack name stays Nothing. If it repeats, the last
				' row wins.
				If currentGeneralSetting.Setting = "Rack1" Then
					_sampleRackName = currentGeneralSetting.Value
				End If
				If currentGeneralSetting.Setting = "Rack2" Then
					_reagentRackName = currentGeneralSetting.Value
				End If
			Next

		Catch ex As Exception
			' The exception is logged and not rethrown, so the object is returned with
			' whatever data was read before the failure.
			ExceptionManager.Instance.LogException(ex)
		End Try
	End Sub
#End Region

End Class
