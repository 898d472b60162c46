' Stand-in for JALDETO.GUI.CJaldetoAuxPrivateGUI, the GUI framework's base of every private
' function control (outside code that can't be had here).
Imports IKS.DTM.PrivateFunctions
Imports DTMLib.Interfaces

Namespace Global.JALDETO.GUI

    ''' <summary>
    ''' Base of a function control the host shows: it keeps the host's arguments and environment and
    ''' a translator, and exchanges argument values with the host's data model.
    ''' </summary>
    ''' <remarks>
    ''' Data exchange: host to control, the host calls UpdateDataToExternalControl, which takes the
    ''' values over and raises UpdateDataToExternalControlFinished. Control to host, the control calls
    ''' RaiseUpdateDataEvent: UpdateDataFromExternalControl lets the host take FunctionArguments into
    ''' its data model, then UpdateDataFromExternalControlFinished follows, and the data model is
    ''' handed back through UpdateDataToExternalControl.
    ''' </remarks>
    Public Class CJaldetoAuxPrivateGUI
        Inherits System.Windows.Forms.UserControl
        Implements IExternGUIControl

        Private m_FunctionArguments As CFunctionArgumentList
        ''' <summary>The host environment (also read by subclasses as a field).</summary>
        Protected m_AppEnvironment As IAppEnvironment
        Private ReadOnly m_Translator As CJaldetoPrivateGUITranslator

        ''' <summary>Raised after the host has pushed new values (UpdateDataToExternalControl).</summary>
        Public Event UpdateDataToExternalControlFinished()
        ''' <summary>Raised after the host has taken the control's values into its data model.</summary>
        Public Event UpdateDataFromExternalControlFinished()
        ''' <summary>For the host: take the values of FunctionArguments into the data model now.</summary>
        Public Event UpdateDataFromExternalControl As EventHandler

        ''' <summary>Designer constructor: no arguments, no environment.</summary>
        Public Sub New()
            MyBase.New()
            m_Translator = New CJaldetoPrivateGUITranslator(Nothing)
        End Sub

        ''' <summary>
        ''' Keeps the host's argument array (the same objects) and environment and creates the
        ''' translator. SetLanguage is left to the subclass, which adds its dictionaries first.
        ''' </summary>
        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New()
            If a_args IsNot Nothing Then
                m_FunctionArguments = New CFunctionArgumentList(a_args)
            End If
            m_AppEnvironment = a_env
            m_Translator = New CJaldetoPrivateGUITranslator(a_env)
        End Sub

        ''' <summary>The host's arguments, in positional order; Nothing in the designer.</summary>
        Public ReadOnly Property FunctionArguments() As CFunctionArgumentList
            Get
                Return m_FunctionArguments
            End Get
        End Property

        ''' <summary>The host environment.</summary>
        Public ReadOnly Property AppEnvironment() As IAppEnvironment
            Get
                Return m_AppEnvironment
            End Get
        End Property

        ''' <summary>The translator of this control; subclasses add their dictionaries to it.</summary>
        Public ReadOnly Property Translator() As CJaldetoPrivateGUITranslator
            Get
                Return m_Translator
            End Get
        End Property

        ''' <summary>The host's communication with the device: Nothing when offline.</summary>
        Public ReadOnly Property ICommunication() As Global.IKS.DTM.PrivateFunctions.ICommunication
            Get
                If m_AppEnvironment Is Nothing Then
                    Return Nothing
                End If
                Return m_AppEnvironment.Communication
            End Get
        End Property

        ''' <summary>Reads the dictionaries for the language; overrides then set their texts.</summary>
        Public Overridable Sub SetLanguage(ByVal a_strLanguage As String) Implements IExternGUIControl.SetLanguage
            m_Translator.RunTranslation(a_strLanguage)
        End Sub

        ''' <summary>The host asks whether the control may close; False keeps it open.</summary>
        Public Overridable Function Close() As Boolean Implements IExternGUIControl.Close
            Return True
        End Function

        ''' <summary>
        ''' Host to control: takes over the values of the given arguments (into the control's own
        ''' argument objects, position by position) and the environment, then raises
        ''' UpdateDataToExternalControlFinished.
        ''' </summary>
        Public Overridable Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            If a_parameters IsNot Nothing Then
                If m_FunctionArguments Is Nothing Then
                    m_FunctionArguments = New CFunctionArgumentList(a_parameters)
                Else
                    Dim l_Own() As IFunctionArgument = m_FunctionArguments
                    For i As Integer = 0 To Math.Min(l_Own.Length, a_parameters.Length) - 1
                        If a_parameters(i) Is Nothing OrElse a_parameters(i) Is l_Own(i) Then
                            Continue For
                        End If
                        If l_Own(i) Is Nothing Then
                            l_Own(i) = a_parameters(i)
                        Else
                            l_Own(i).Value = a_parameters(i).Value
                        End If
                    Next
                End If
            End If
            If a_env IsNot Nothing Then
                m_AppEnvironment = a_env
            End If
            RaiseEvent UpdateDataToExternalControlFinished()
        End Sub

        ''' <summary>
        ''' Control to host: the host takes FunctionArguments into its data model
        ''' (UpdateDataFromExternalControl), UpdateDataFromExternalControlFinished is raised, and the
        ''' data model comes back through UpdateDataToExternalControl. Runs on the GUI thread, after
        ''' the caller has returned when the control has a window.
        ''' </summary>
        Protected Sub RaiseUpdateDataEvent()
            RunOnGUIThread(AddressOf UpdateDataSequence)
        End Sub

        Private Sub UpdateDataSequence()
            RaiseEvent UpdateDataFromExternalControl(Me, EventArgs.Empty)
            RaiseEvent UpdateDataFromExternalControlFinished()
            UpdateDataToExternalControl(m_FunctionArguments, m_AppEnvironment)
        End Sub

        ''' <summary>
        ''' Runs an action on the GUI thread: posted (BeginInvoke) when the control has a window,
        ''' else at once on the calling thread.
        ''' </summary>
        Friend Sub RunOnGUIThread(ByVal a_Action As Action)
            If IsHandleCreated AndAlso Not IsDisposed Then
                Try
                    BeginInvoke(a_Action)
                    Return
                Catch ex As InvalidOperationException
                    ' The window went away meanwhile: run it here.
                End Try
            End If
            a_Action()
        End Sub

    End Class

End Namespace
