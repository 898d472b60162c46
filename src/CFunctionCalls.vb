Option Strict Off
Imports DTMLib.Interfaces
Imports IKS.DTM.PrivateFunctions

''' <summary>
''' Shared entry points that the host looks up by name. Each one wraps a single constructor or
''' helper call in a Try block. On an exception it reports through Globals.ReportException and
''' returns Nothing for dialog functions or False for check and copy functions. Callers must
''' therefore expect Nothing or False after any failure.
''' </summary>
Public Class CFunctionCalls

#Region "------------------------------------------------------- Construction / Destruction"

#End Region

#Region "------------------------------------------------------- Help Functions"


#End Region

#Region "------------------------------------------------------ Eventhandler"

#End Region

#Region "------------------------------------------------------ Properties"

#End Region

#Region "------------------------------------------------------ Methods"

#Region "------------------ public methods"

    ''' <summary>External GUI Function called for setting the device type</summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function DeviceTypeSelection(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            ' GetCurrentMethod is evaluated inside the catch, so the report names this entry point
            ' rather than the constructor that threw.
            Return New CDeviceTypeSelection(a_args, a_env)
        Catch ex As Exception
            ' The exception is reported with a_env, the same environment the dialog would have
            ' used.
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>External GUI Function called for resetting the device with one command or device display reset button</summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function OneCommandReset(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            ' This entry point serves both the one-command reset and the device display reset
            ' button. Both paths get Nothing if the dialog cannot be built.
            Return New COneCommandReset(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Function handles a WHG ID change
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function WHG_Handling(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        'created by MetaDTM
        Try
            ' The Boolean from CWhgHandling.WHG_Handling is returned as it is. False also covers
            ' an exception raised while handling the WHG ID change.
            Return CWhgHandling.WHG_Handling(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Function call for viewing current output setting (Measured Value Mapping)
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function ViewCurrentOutputSettings(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            ' Nothing is returned to the host when the mapping view fails to construct. The error
            ' has already been reported through a_env by then.
            Return New CViewCurrentOutputSettings(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for reflection simulation
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function ReflectionSimulation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            ' All simulation entry points from here on follow the same rule: a dialog on success,
            ' or Nothing after the exception has been reported.
            Return New CReflectionSimulation(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for volume flow simulation
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function VolumeFlowSimulation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            Return New CVolumeFlowSimulation(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for Sensor Value simulation
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function SensorValueSimulation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            Return New CSensorValueSimulation(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for distance simulation
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function DistanceSimulation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            Return New CDistanceSimulation(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for level simulation
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function LevelSimulation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            Return New CLevelSimulation(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for volume, mass, length simulation
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function VolumeMassLengthSimulation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            Return New CVolumeMassLengthSimulation(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for ullage volume, mass, length simulation
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function UllageVolumeMassLengthSimulation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            Return New CUllageVolumeMassLengthSimulation(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for tank view ullage volume, mass, lin. distance
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function TankViewUllageVolumeMassLinDistance(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            ' The tank view entry points follow the same rule. A constructor exception never
            ' reaches the host. It is reported and answered with Nothing.
            Return New CTankViewUllageVolumeMassLinDistance(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for tank view volume, mass, lin. level
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function TankViewVolumeMassLinLevel(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            Return New CTankViewVolumeMassLinLevel(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for tank view sensor value
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function TankViewSensorValue(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            Return New CTankViewSensorValue(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for tank view distance
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function TankViewDistance(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            Return New CTankViewDistance(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for tank view level
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function TankViewLevel(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            Return New CTankViewLevel(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for measurement default
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function MeasurementDefault(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            ' The measurement default dialog follows the same pattern, so the caller must handle
            ' Nothing.
            Return New CMeasurementDefault(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for install device
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function InstallParameters(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            ' InstallParameters returns Nothing if the install dialog cannot be built.
            Return New CInstallParameters(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Function call for conversion function table edit
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function ConversionEditTable(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM

        ' This entry point falls through to the Return after the Try block. The outcome is the
        ' same as in the other entry points: the control on success, Nothing after a reported
        ' exception.
        Try
            Return New CConversionFunctionEdit(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
        End Try
        ' This line is reached only after the catch has reported an exception.
        Return Nothing
    End Function

    ''' <summary>
    ''' Function call for conversion function table input
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function ConversionInputTable(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            ' The input table entry point and its wet calibration variant below follow the same
            ' rule of reporting and then returning Nothing.
            Return New CConversionFunctionInput(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for conversion input table wet calibration
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function ConversionInputTableWet(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            Return New CConversionFunctionInputWet(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function call for validation of columns depending on settings
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function ClusterChecks(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            ' The type constructed here has the same name as this function. New binds the name as
            ' a type, so renaming either the function or the class changes which one this line
            ' refers to.
            Return New ClusterChecks(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
	''' Function call for viewing parameters
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function WizardParameterViewWithCommunication(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			' The wizard parameter view and the finish page share the same error handling. A
			' failed page yields Nothing rather than an exception.
			Return New CWizardParameterViewWithCommunication(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Function call for finish page
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function FinishPage(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			Return New CFinishPage(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' External GUI Function called for user level login
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function UserLevelLoginFunction(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			' As with ClusterChecks, the constructed class shares this function's name. The same
			' holds for the password, reset, lock, two-point calibration and NVRAM reset entry
			' points below.
			Return New UserLevelLoginFunction(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' External GUI Function called for user level change password
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function UserLevelChangePassword(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			Return New UserLevelChangePassword(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' External GUI Function called for user level reset password
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function UserLevelResetPassword(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			Return New UserLevelResetPassword(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' External GUI Function for reset
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function ResetFunction(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			' The reset dialog is built here. Any exception from its constructor is reported and
			' turned into Nothing.
			Return New ResetFunction(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Function call for copying a parameter value (e.g. Empty Spectrum Supression)
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>True if successful, False if error occured</returns>
	''' <remarks></remarks>
	Public Shared Function CopyParameterValue(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
		'created by MetaDTM
		Try
			' The helper's own result is not used. True here means only that
			' SimpleHelpFunctions.CopyParameterValue returned without an exception.
			Call SimpleHelpFunctions.CopyParameterValue(a_args, a_env)
			Return True
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			' False here means an exception was raised and reported. It does not mean the copy ran
			' and found nothing to copy.
			Return False
		End Try
	End Function

	''' <summary>
	''' Function call parameter copy
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function ParameterCopy(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
		'created by MetaDTM
		Try
			' Unlike CopyParameterValue, this passes the helper's Boolean through. False can
			' therefore mean either that the copy reported failure or that it threw.
			Return CValidation.ParameterCopy(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return False
		End Try
	End Function

	''' <summary>
	''' Function call for two point calibration current output
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function TwoPointCalibrateCurrentOutForService(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			' The second current output has its own entry point and dialog class below. Both
			' return Nothing on a reported exception.
			Return New TwoPointCalibrateCurrentOutForService(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Function call for two point calibration current output
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function TwoPointCalibrateCurrentOutForServiceSecondOut(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			Return New TwoPointCalibrateCurrentOutForServiceSecondOut(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Function call for locking device
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function LockDevice(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			' If the lock dialog cannot be created, the host receives Nothing after the error has
			' been reported.
			Return New LockDevice(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Increments the trigger counter and returns false.
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>Always False</returns>
	''' <remarks>This function is necessary so that the Wizard does not exit with a message in it's handler. This message 
	'''          would interfere with the LAD error.</remarks>
	Public Shared Function TriggerNE107_AsPostWrite(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
		' The counter in the first argument is advanced on every call and wrapped so that it stays
		' between 1 and 99. For example, 42 becomes 43, and 99 becomes 100, which is then set back
		' to 1. The written value always differs from the one read, so every call counts as a
		' change. This method has no Try block, so an empty argument array or a missing first
		' argument raises straight to the caller instead of being reported.
		a_args(0).IntValue += 1
		' The test is >= rather than =, so a stored value that is already 100 or higher also
		' restarts at 1 instead of climbing further.
		If a_args(0).IntValue >= 100 Then
			a_args(0).IntValue = 1
		End If
		' The result is False on every path, whatever the counter holds. The wizard relies on this
		' so that its handler does not exit with a message of its own, as the remarks above
		' describe.
		Return False
	End Function

	''' <summary>
	''' Function to check Electronic Revision
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>Result of the check, False if error occured</returns>
	''' <remarks></remarks>
	Public Shared Function CheckElectronicRevision(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
		'created by MetaDTM
		Try
			' The check result is returned unchanged. False stands for both a failed revision
			' check and a reported exception.
			Return ElectronicRevision.ElectronicRevision_OWX(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return False
		End Try
	End Function

	''' <summary>
	''' Function to check Electronic Revision for TBM
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>Result of the check, False if error occured</returns>
	''' <remarks></remarks>
	Public Shared Function CheckElectronicRevisionTBM(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
		'created by MetaDTM
		Try
			' This is the TBM variant of the revision check. It uses the same pass-through rule,
			' so False also covers a reported exception.
			Return ElectronicRevision.ElectronicRevisionTBM(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return False
		End Try
	End Function

	''' <summary>
	''' Function to check Manufacturer ID
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>Result of the check, False if error occured</returns>
	''' <remarks></remarks>
	Public Shared Function CheckManufacturerID(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
		Try
			' This has no MetaDTM marker but follows the same pattern: the helper's result, or
			' False after a reported exception.
			Return CheckManufacturerAndDeviceID.CheckManufacturerID(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return False
		End Try
	End Function

	''' <summary>
	''' Function to check DeviceType ID
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>Result of the check, False if error occured</returns>
	''' <remarks></remarks>
	Public Shared Function CheckDeviceTypeID(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
		Try
			' The device type check shares its helper class with the manufacturer check above.
			' False covers both a mismatch and a reported exception.
			Return CheckManufacturerAndDeviceID.CheckDeviceTypeID(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return False
		End Try
	End Function

	''' <summary>
	''' Function called for importing and exporting ASCII
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function ImportExport(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Return New CImportExport(a_args, a_env)
	End Function

	''' <summary>
	''' Function to record an empty spectrum.
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function RecordEmptySpectrum(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			' The two empty spectrum recorders are separate classes. Each one is reported and
			' returns Nothing on its own failure.
			Return New CRecordEmptySpectrum(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Function to record an empty spectrum.
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function RecordEmptySpectrumV2(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			Return New CRecordEmptySpectrumV2(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' External GUI Function for unlocking the extended range bands.
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function UnlockExtendedRange(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			' The unlock dialogs for the extended range and for SIL setup both follow the
			' report-then-Nothing rule.
			Return New CUnlockExtendedRange(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' External GUI Function for unlocking the SIL setup.
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function UnlockSIL(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			Return New CUnlockSIL(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' External GUI Function for the simulation overview.
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>GUI Object</returns>
	''' <remarks></remarks>
	Public Shared Function SimulationOverview(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
		'created by MetaDTM
		Try
			' The simulation overview returns Nothing after a reported constructor exception.
			Return New CSimulationOverview(a_args, a_env)
		Catch ex As Exception
			Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' External Function for checking the SIL protection.
	''' </summary>
	''' <param name="a_args">Actual arguments from calling method</param>
	''' <param name="a_env">Application Environment</param>
	''' <returns>Result of the check, False if error occured</returns>
	''' <remarks></remarks>
    Public Shared Function CheckSILProtection(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        'created by MetaDTM
        Try
            ' The result of CSIL_Protection.Check_SIL_Protection is passed on unchanged. Only an
            ' exception turns it into False.
            Return CSIL_Protection.Check_SIL_Protection(a_args, a_env)
        Catch ex As Exception
            ' This catch does not go through Globals.ReportException. It builds its own caption
            ' from the declaring type and method name, and a body that adds the executing
            ' assembly, the exception source and the exception message.
            Dim strMethod As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name
            Dim strMessage As String = "Exception occured in " & vbCrLf & _
                                       "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly().ToString & vbCrLf & _
                                       "Function: " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf & _
                                       "Exception Source: " & ex.Source & vbCrLf & _
                                       "Exception Message: " & ex.Message
            ' The message is shown through a_env with an Information icon and a single OK button.
            ' The call needs a_env, since no other reporting path is used here.
            a_env.ShowMessage(strMessage, strMethod, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            ' False is returned both when the protection check fails and when it throws, so a
            ' caller cannot tell the two apart from the result alone.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' External GUI Function for quick setup.
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function QuickSetup(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            ' The quick setup dialog follows the same rule as the other dialog entry points.
            Return New CQuickSetup(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' External GUI Function called when resetting  the device
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>GUI Object</returns>
    ''' <remarks></remarks>
    Public Shared Function ResetDisplayNVRAM(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        'created by MetaDTM
        Try
            ' The NVRAM reset dialog is separate from OneCommandReset and ResetFunction. It
            ' returns Nothing after a reported exception.
            Return New ResetDisplayNVRAM(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' External Function to check the Device Revision
    ''' </summary>
    ''' <param name="a_args">Actual arguments from calling method</param>
    ''' <param name="a_env">Application Environment</param>
    ''' <returns>True if successful, False if failed</returns>
    ''' <remarks></remarks>
    Public Shared Function CheckDeviceRevision(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        Try
            ' A False result here may come from the revision check itself or from a reported
            ' exception. The Try block does not distinguish the two.
            Return DeviceRevision.CheckDeviceRevision(a_args, a_env)
        Catch ex As Exception
            Globals.ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, a_env)
            Return False
        End Try
    End Function

#End Region

#Region "------------------ private methods"

#End Region

#End Region

End Class
