using System;
using System.Collections;
using System.Text;
using Solrato.ConfigurationManagement;
using Solrato.MethodRun.Model;
using Solrato.XmlManagement;
using Solrato.MethodRun.Util;

namespace Solrato.S200.MethodRun.InstrumentSpecificCodeGenerator
{
	/// <summary>
	/// The class contains instrument specific implementations of the InstrumentSpecificGenerateMDLBase,
	/// used when generating a method run file for the S200.
	/// </summary>
	public class S200InstrumentSpecificCode : InstrumentSpecificGenerateMDLBase
	{
		#region " Members "

		private enum debugModeFlags
		{
			release = 0,
			debug = 1
		}

		private const string _SETTINGS_SECTION = "settings";
		private const string _DEBUG_MODE_NODE = "debugMode";
		private const string _DETECTION_TEXT = "Detection";
		private const string _DETECTION_TEXT_SINGLE = "DetectionSingle";
		private const string _DETECTION_TEXT_DUAL = "DetectionDual";
		private const string _DETECTION_TEXT_MULTI = "DetectionMulti";
		private const string _SINGLE_TEXT = "Single";
		private const string _DUAL_TEXT = "Dual";
		private const string _MULTI_TEXT = "Multi";

		private const string _FLOW_PATH_REFERENCE = "Ref.Subtr";

		//Detection mode---Multi reference options mappings
		//'2-1,4-3'
		private const string _FLOW_PATH_REFERENCE_21 = "reference 2-1";
		//'2-1,3-1,4-1'
		private const string _FLOW_PATH_REFERENCE_31 = "reference 3-1";
		//'2-1,3-1,4-1'
		private const string _FLOW_PATH_REFERENCE_41 = "reference 4-1";
		//'2-1,4-3'
		private const string _FLOW_PATH_REFERENCE_43 = "reference 4-3";


		//placeholder constant in the Filestub for APROG
		private const string RUN_PREPARATIONS_CODE = "($RUN_PREPARATIONS_CODE)";

		//placeholder constant in the Filestub for APROG
		private const string APROG_START_FLOW = "($APROG_START_FLOW)";

		#endregion
		#region " Constructors "

		/// <summary>
		/// Constructor.
		/// </summary>
		public S200InstrumentSpecificCode()
		{
		}
		#endregion
		#region " Methods "

		/// <summary>
		/// Generates detection code MDL code depending on what detection has been selected
		/// </summary>
		/// <returns>detection code as a string</returns>
		private string GetDetectionCode()
		{
			DetectionAdapter detections;
			string retStr = "";
			detections = MethodManager.Instance.GetDetectionAdapter();
			FieldData dataClassifier = (FieldData)detections.GetDetectionValue(_DETECTION_TEXT);

			// Only the three known detection texts produce output; any other value leaves an empty
			// string, which writes a bare "DETECTION" line.
			if (((StaticSetValue)dataClassifier.Value).Value.Equals(_SINGLE_TEXT))
			{
				retStr = ((StaticSetValue)((FieldData)detections.GetDetectionValue(_DETECTION_TEXT_SINGLE)).Value).Value;
			}
			else if (((StaticSetValue)dataClassifier.Value).Value.Equals(_DUAL_TEXT))
			{
				retStr = ((StaticSetValue)((FieldData)detections.GetDetectionValue(_DETECTION_TEXT_DUAL)).Value).Value;
			}
			else if (((StaticSetValue)dataClassifier.Value).Value.Equals(_MULTI_TEXT))
			{
				retStr = ((StaticSetValue)((FieldData)detections.GetDetectionValue(_DETECTION_TEXT_MULTI)).Value).Value;
			}

			return retStr;
		}

		/// <summary>
		/// Get the debug mode from the local settingsfile - used for the S200.
		/// </summary>
		/// <returns>Debug mode - of type debugModeFlags.</returns>
		private debugModeFlags GetDebugMode()
		{
			debugModeFlags ret;

			XmlSection localSettings = (XmlSection)ConfigurationManager.Instance.GetSection(_SETTINGS_SECTION);
			// Only the exact text "0" means release; any other value, including an empty one,
			// selects debug.
			if (localSettings.GetString(_DEBUG_MODE_NODE).Equals(((int)debugModeFlags.release).ToString()))
			{
				ret = debugModeFlags.release;
			}
			else
			{
				ret = debugModeFlags.debug;
			}

			return ret;
		}

		#endregion
		#region" InstrumentSpecificGenerateMDLBase Methods "

		/// <summary>
		/// Generate code for main start.
		/// </summary>
		/// <param name="methodSettingsItem">MethodSetting.</param>
		/// <param name="runSettingsItem">RunSetting values (needed for some instruments.</param>
		/// <param name="variablefields">Container including all the variable fields (may be empty but not null!).</param>
		/// <param name="variableValues">Entered parameter values (using unique field keys).</param>
		/// <returns>MDL code.</returns>
		public override StringBuilder GenerateMainStartCode(MethodSettings methodSettingsItem, RunSettings runSettingsItem, FieldDataContainer variablefields, KeyValueList variableValues)
		{
			StringBuilder returnValue = new StringBuilder();

			//Add Main statement
			returnValue.Append("MAIN" + Environment.NewLine);
			// The placeholder is appended with no line break, so the text that later replaces it
			// has to bring its own line ending before DETECTION.
			returnValue.Append(RUN_PREPARATIONS_CODE);

			//Add Detection statement
			returnValue.Append("DETECTION " + GetDetectionCode() + Environment.NewLine);

			//Add filetag-row
			returnValue.Append("FILETAG " + "\"" + "ConcUnit=" + methodSettingsItem.ConcentrationUnit + "\"" + Environment.NewLine);

			//Let the method run in base flow during initial stabilisation
			returnValue.Append("FLOW " + MethodManager.Instance.MethodSettingBaselineFlowValue + Environment.NewLine);

			return returnValue;
		}

		/// <summary>
		/// GenerateMethodFinishedCode.
		/// </summary>
		/// <param name="methodSettingsItem">MethodSetting.</param>
		/// <returns>MDL code.</returns>
		public override StringBuilder GenerateMethodFinishedCode(MethodSettings methodSettingsItem)
		{
			StringBuilder returnValue = new StringBuilder();

			// The rack temperature is set before the main temperature, and only when the method
			// lets the rack temperature vary; when no after-run temperature is used, nothing is
			// written.
			if (methodSettingsItem.TemperatureAfterRunUsed)
			{
				if (methodSettingsItem.RackTemperatureVaries)
				{
					returnValue.Append("custcmd SetRackTemp " + methodSettingsItem.TemperatureAfterRun + Environment.NewLine);
				}
				returnValue.Append("CUSTCMD SetTemp " + methodSettingsItem.TemperatureAfterRun + Environment.NewLine);
			}
			else
			{
				returnValue.Append("");
			}

			return returnValue;
		}


		/// <summary>
		/// GenerateBlockCode.
		/// </summary>
		/// <param name="blockSettingsItem">BlockSetting.</param>
		/// <param name="lastBlockSettingsItem">The last block setting.</param>
		/// <param name="variableFields">Container including all the variable fields (may be empty but not null!).</param>
		/// <param name="variableValues">Entered parameter values (using unique field keys).</param>
		/// <param name="cycleInstanceId">the cycle type instance id for the current cycle.</param>
		/// <returns>MDL code.</returns>
		public override StringBuilder GenerateBlockCode(BlockSettings blockSettingsItem, BlockSettings lastBlockSettingsItem, FieldDataContainer variableFields, KeyValueList variableValues, string cycleInstanceId)
		{
			StringBuilder returnValue = new StringBuilder();
			// The temperature is set first, then buffer priming runs while it settles, and
			// Wait4Temp comes last, so the buffer change does not wait on the temperature.
			if (blockSettingsItem.Temperature != lastBlockSettingsItem.Temperature)
			{
				if (MethodManager.Instance.MethodSettingsRackTemperatureVaries)
				{
					returnValue.Append("custcmd SetRackTemp " + blockSettingsItem.Temperature + Environment.NewLine);
				}
				returnValue.Append("FILETAG StatusMsg=Setting_up_temperature" + Environment.NewLine);
				returnValue.Append("CUSTCMD SetTemp " + blockSettingsItem.Temperature + Environment.NewLine);
			}
			// A buffer change primes the whole system with ChangeAll; an unchanged buffer writes
			// nothing.
			if (!blockSettingsItem.BufferChange.Equals(lastBlockSettingsItem.BufferChange))
			{
				returnValue.Append("FileTagStatusMsg Priming system with new buffer#" + Environment.NewLine);
				returnValue.Append("Buffer " + blockSettingsItem.BufferChange + Environment.NewLine);
				returnValue.Append("ChangeAll" + Environment.NewLine);
				returnValue.Append("FileTagStatusMsg" + Environment.NewLine);
			}
			// This repeats the first temperature test so that the wait is placed after priming; if
			// the temperature is unchanged, no wait is added.
			if (blockSettingsItem.Temperature != lastBlockSettingsItem.Temperature)
			{
				returnValue.Append("FILETAG StatusMsg=Checking_temperature" + Environment.NewLine);
				returnValue.Append("CUSTCMD Wait4Temp " + blockSettingsItem.Temperature + Environment.NewLine);
			}

			return returnValue;
		}

		/// <summary>
		/// GenerateBlockCode.
		/// </summary>
		/// <param name="blockSettingsItem">BlockSetting.</param>
		/// <param name="methodSettingsItem">The previous Block- or MethodSetting.</param>
		/// <param name="variablefields">Container including all the variable fields (may be empty but not null!).</param>
		/// <param name="variableValues">Entered parameter values (using unique field keys).</param>
		/// <param name="cycleInstanceId">the cycle type instance id for the current cycle.</param>
		/// <returns>MDL code.</returns>
		public override StringBuilder GenerateBlockCode(BlockSettings blockSettingsItem, MethodSettings methodSettingsItem, FieldDataContainer variablefields, KeyValueList variableValues, String cycleInstanceId)
		{
			StringBuilder returnValue = new StringBuilder();

			// For the first block the rack temperature is always set when it may vary, even if it
			// equals the temperature before the run.
			if (methodSettingsItem.RackTemperatureVaries)
			{
				returnValue.Append("custcmd SetRackTemp " + blockSettingsItem.Temperature + Environment.NewLine);
			}
			if (blockSettingsItem.Temperature != methodSettingsItem.TemperatureBeforeRun)
			{
				returnValue.Append("FILETAG StatusMsg=Setting_up_temperature" + Environment.NewLine);
				returnValue.Append("CUSTCMD SetTemp " + blockSettingsItem.Temperature + Environment.NewLine);
			}

			// The first block always writes its buffer and never primes with ChangeAll, unlike
			// later blocks.
			returnValue.Append("Buffer " + blockSettingsItem.BufferChange + Environment.NewLine);

			//Only if the temperature changed there is a need for the temperature statements.
			if (blockSettingsItem.Temperature != methodSettingsItem.TemperatureBeforeRun)
			{
				returnValue.Append("FILETAG StatusMsg=Checking_temperature" + Environment.NewLine);
				returnValue.Append("CUSTCMD Wait4Temp " + blockSettingsItem.Temperature + Environment.NewLine);
			}


			return returnValue;
		}
		/// <summary>
		/// Get the unique MDL code needed after a run has returned.
		/// </summary>
		/// <returns>MDL code as string.</returns>
		public override StringBuilder GenerateAPROGEndCode()
		{
			StringBuilder returnValue = new StringBuilder();

			// REFRESH is the only instrument-specific line written after a run has returned.
			returnValue.Append("REFRESH" + Environment.NewLine);

			return returnValue;
		}
		/// <summary>
		/// Verify that the detection set by user corresponds with the commands used in the method.
		/// </summary>
		/// <param name="message">Outmessage to user in case of errors.</param>
		/// <param name="highestDataCollectionRateValue">Highest used data collection rate in method.</param>
		/// <returns>True if calculations shows that there is no detection errors in the method.</returns>
		public override bool VerifyDetection(StringBuilder message, int highestDataCollectionRateValue)
		{
			ArrayList addedCycleList = new ArrayList();

			Boolean detectionMatch;

			DetectionAdapter detections = MethodManager.Instance.GetDetectionAdapter();
			KeyValueList blocks;
			string cycleId;
			bool dualDetection = false;
			bool multiDetection = false;
			DataClassifierBase multiOption = null;
			bool conflictingDetectionSetting = false;

			CycleAdapter cAdapter;
			ArrayList cListOfCommandInformation;
			ArrayList cCommandSpecInfo;
			BaseCommand command;


			//if single detection selected
			DataClassifierBase detectionSetting = detections.GetDetectionValue(_DETECTION_TEXT);
			// Only the classifier's text is compared here, so "Single", "Dual" and "Multi" must
			// match the stored values exactly; any other value goes down the dual/multi branch
			// with both flags false.
			if (detectionSetting.Value.ToString().Equals(_SINGLE_TEXT))
			{
				detectionMatch = true; //nothing to check for single detection setting, we believe theese are always OK
			}
			else //dual or multi is set
			{
				if (detectionSetting.Value.ToString().Equals(_DUAL_TEXT))
				{
					dualDetection = true;
					multiOption = detections.GetDetectionValue(_DETECTION_TEXT_DUAL);
				}
				else if (detectionSetting.Value.ToString().Equals(_MULTI_TEXT))
				{
					multiDetection = true;
					multiOption = detections.GetDetectionValue(_DETECTION_TEXT_MULTI);
				}

				blocks = MethodManager.Instance.FetchAllBlocks();
				// Blocks are reduced to distinct cycle references so that each cycle type is
				// scanned once, even when many blocks share it.
				for (int i = 0; i <= blocks.Count - 1; i++)
				{
					cycleId = MethodManager.Instance.FetchBlockAdapter(blocks[i].Key.ToString()).CycleReference;

					if (!addedCycleList.Contains(cycleId))
					{
						addedCycleList.Add(cycleId);
					}
				}

				for (int iCycle = 0; iCycle <= (addedCycleList.Count - 1); iCycle++)
				{
					cAdapter = MethodManager.Instance.FetchCycleAdapter(addedCycleList[iCycle].ToString());
					cListOfCommandInformation = cAdapter.GetListOfCommandInformation();

					// Every command in a cycle is looked at, but only ConditionCommand results are
					// checked, and one conflict message is added for each offending command, so a
					// cycle type can appear more than once in the message.
					for (int i = 0; i <= (cListOfCommandInformation.Count - 1); i++)
					{
						command = cAdapter.GetCommand(((CommandInformation)cListOfCommandInformation[i]).CommandId);
						//only commands of type ConditionCommand
						if (command is ConditionCommand)
						{
							// The returned list is searched with Contains, so the flow-path texts
							// must match the constants exactly, including case and spacing.
							cCommandSpecInfo = (ArrayList)command.GetCommandSpecificInformation(null, null);

							//single reference not Ref.Subtr, e.g. flow path 21 - always supported
							if (dualDetection)
							{
								// In dual mode only the "1,2" and "3,4" options reject Ref.Subtr;
								// any other dual option passes without a check.
								if (((multiOption.Value.ToString()).Equals("1,2")
									 || (multiOption.Value.ToString()).Equals("3,4"))
									 && (cCommandSpecInfo.Contains(_FLOW_PATH_REFERENCE)))
								{
									message.Append("Conflicting detection settings. An adaptivity command in cycle type '"
													+ cAdapter.Name + "' uses" + Environment.NewLine + "flow path reference which is not available with the selected detection setting.");

									conflictingDetectionSetting = true;
								}
							}
							else if (multiDetection)
							{
								// With all four channels measured separately, no "reference x-y"
								// subtraction is accepted.
								if (multiOption.Value.ToString().Equals("1,2,3,4"))
								{
									if (cCommandSpecInfo.Contains(_FLOW_PATH_REFERENCE_21)
										|| cCommandSpecInfo.Contains(_FLOW_PATH_REFERENCE_31)
										|| cCommandSpecInfo.Contains(_FLOW_PATH_REFERENCE_41)
										|| cCommandSpecInfo.Contains(_FLOW_PATH_REFERENCE_43))
									{
										message.Append("Conflicting detection settings. An adaptivity command in cycle type '"
														+ cAdapter.Name + "' uses" + Environment.NewLine + "flow path reference which is not available with the selected detection setting.");

										conflictingDetectionSetting = true;
									}
								}
								else if (multiOption.Value.ToString().Equals("2-1,4-3"))
								{
									if (cCommandSpecInfo.Contains(_FLOW_PATH_REFERENCE_31)
										|| cCommandSpecInfo.Contains(_FLOW_PATH_REFERENCE_41))
									{
										message.Append("Conflicting detection settings. An adaptivity command in cycle type '"
														+ cAdapter.Name + "' uses flow path" + Environment.NewLine + "reference '3-1' or '4-1' which is not available with the selected detection setting.");

										conflictingDetectionSetting = true;
									}
								}
								else if (multiOption.Value.ToString().Equals("2-1,3-1,4-1"))
								{
									if (cCommandSpecInfo.Contains(_FLOW_PATH_REFERENCE_43))
									{
										message.Append("Conflicting detection settings. An adaptivity command in cycle type '"
														+ cAdapter.Name + "' uses flow path" + Environment.NewLine + "reference '4-3' which is not available with the selected detection setting.");

										conflictingDetectionSetting = true;
									}
								}
								else
								{
									// An unknown multi option throws rather than passing silently,
									// but only once a ConditionCommand is reached; a method with
									// no such command returns true.
									throw new Exception("Detection setting '" + multiOption.Value.ToString() + "' is unhandled.");
								}
							}
							else
							{
								// This is reached when the detection text was neither Dual nor
								// Multi, and only if some cycle holds a ConditionCommand.
								throw new Exception("Unsupported detection mode.");
							}
						}
					}
				}//End looping cycle types used in method

				// A conflict does not stop the scan, so the message collects every conflicting
				// command before false is returned.
				if (conflictingDetectionSetting)
				{
					detectionMatch = false;
				}
				else
				{
					detectionMatch = true;
				}
			}
			return detectionMatch;
		}

		/// <summary>
		/// Generates the flow specific code for aprog files
		/// </summary>
		/// <param name="flowParameter">A string representing the flow to be set</param>
		/// <returns>Text to put into .mdl-file</returns>
		public override StringBuilder GenerateAprogFlowCode(string flowParameter)
		{
			StringBuilder returnValue = new StringBuilder();

			returnValue.Append("FLOW " + flowParameter + Environment.NewLine);

			return returnValue;
		}

		/// <summary>
		/// Generates the MODE code of mdl file to be produced.
		/// </summary>
		/// <param name="dataCollectionRateValue">The highest used fraction specified as 1/dataCollectionRate </param>
		/// <param name="increasedSampleThroughput">An indication of if increased sample throughput will be used</param>
		/// <returns>Code stub</returns>
		public override StringBuilder GenerateAprogModeCode(int dataCollectionRateValue, bool increasedSampleThroughput)
		{
			StringBuilder returnValue = new StringBuilder();

			// Any settings value other than the text "0" counts as debug, and debug always adds -r
			// whatever increasedSampleThroughput says.
			if (GetDebugMode() == debugModeFlags.release)
			{
				if (increasedSampleThroughput)
				{
					returnValue.AppendLine("MODE -nt -r"); //-r = --usage:   Set Dataline repeat flag, this is used to extend tolerance for the Solrato ASCII file output on how old it will accept data to be. Necessary when running over multiple methods with parameter sets. 
				}
				else
				{
					returnValue.AppendLine("MODE -nt");
				}
			}
			else
			{
				returnValue.AppendLine("MODE -nt -r");// For testing -r = --usage:   Set Dataline repeat flag, this is used to extend tolerance for the Solrato ASCII file output on how old it will accept data to be. Necessary when running over multiple methods with parameter sets. 
			}


			// The interval is taken from the method setting, not from dataCollectionRateValue, so
			// the parameter has no effect on the rate line.
			int dataCollectionRate = MethodManager.Instance.MethodSettingDataCollectionRateAsInteger;

			// Only the rates 10, 20 and 40 get a matching interval; each writes 1/rate as both -d
			// and -f, e.g. 20 gives 0.05. Any other value, including 0 or negative, falls to -d0.1
			// -f1.
			switch (dataCollectionRate)
			{
				case 20:
					returnValue.AppendLine("MODE -d0.05 -f0.05");
					break;
				case 10:
					returnValue.AppendLine("MODE -d0.1 -f0.1");
					break;
				case 40:
					returnValue.AppendLine("MODE -d0.025 -f0.025");
					break;
				default:
					returnValue.AppendLine("MODE -d0.1 -f1");
					break;
			}
			// The flow placeholder is written out as literal text; it must stay between the MODE
			// lines and the WAIT line so that whatever later replaces it lands before the run
			// starts.
			returnValue.AppendLine(APROG_START_FLOW);
			returnValue.AppendLine("*1 WAIT 1 -b");//-b flag makes the S200 start immediately

			return returnValue;
		}

		#endregion
	}
}
