''' <summary>
''' Base class for all Plugin Actions
''' </summary>
Public MustInherit Class gfAction
    Inherits gfCore.gfTool

#Region "Return Codes"

    ''' <summary>
    ''' When the Action has completed what should happen next
    ''' </summary>
    ''' <remarks>WorkProc Note:  ReturnCodes are not yet respected by WorkProc Actions</remarks>
    Public Enum eReturnCode
        ''' <summary>
        ''' In the given script the action should stop processing any further actions
        ''' </summary>
        Return_StopProcessingThis = 0
        ''' <summary>
        ''' Inform the script that everything worked as it should have, and processing can continue
        ''' </summary>
        Return_KeepProcessing = 1
        ''' <summary>
        ''' Inform the script that nothing happened and the next piece of code should be executed or processing ended
        ''' </summary>
        Return_NoEventMatched = 2
        ''' <summary>
        ''' Inform the script that it should stop processing altogether, it is the same as return_stopprocessingthis, but the next event is not allowed to process
        ''' </summary>
        Return_StopProcessingAll = 3
    End Enum

#End Region

    ''' <summary>
    ''' This runs while the derived plugin is being built, so Me.GetType is the concrete plugin
    ''' type. DeclaredOnly means Execute must be declared on that type itself. An Execute
    ''' inherited from an intermediate class is not found, and ExecuteMethodInfo stays Nothing.
    ''' Declaring more than one public instance Execute overload makes GetMethod throw
    ''' AmbiguousMatchException.
    ''' </summary>
    Public Sub New()
        ' MethodInfo for the Execute function.  Allows getting of plugin parameters
        ExecuteMethodInfo = Me.GetType.GetMethod("Execute", System.Reflection.BindingFlags.DeclaredOnly Or _
                                                            System.Reflection.BindingFlags.Instance Or _
                                                            System.Reflection.BindingFlags.Public)
    End Sub

    Public Overloads Sub Initialise(ByRef oObjectNode As System.Xml.XmlNode, ByRef oPlugInManager As gfCore.gfPluginManager, ByRef htValues As System.Collections.Hashtable, ByRef oTaskManager As gfCore.gfTaskManager)
        MyBase.Initialise(oObjectNode, oPlugInManager, htValues, oTaskManager)
    End Sub

    ''' <summary>
    ''' Instruct the Action to execute the class, by calling Execute().  This handles the conversion of parameters for you.
    ''' </summary>
    ''' <remarks>WorkProc Note:  Exceptions are handled by the main helperlib.callWorkProc (which handles the ProcessExecute() call)</remarks>
    Public Function ProcessExecute() As eReturnCode
        Dim oParameters() As Object
        ' This default is what the caller gets if ProcessArgs returns False or anything in the
        ' Try throws, and it stops this script.
        Dim returnCode As eReturnCode = eReturnCode.Return_StopProcessingThis

        Try
            ' Execute is only invoked when ProcessArgs returns True and fills oParameters.
            If gfHelper.ProcessArgs(Parameters, ExecuteMethodInfo, Values, oParameters) = True Then
                ' Invoke returns Object, and the value is converted to eReturnCode, so Execute
                ' must return that enum or a compatible integer. Exceptions thrown inside
                ' Execute reach the Catch wrapped in a TargetInvocationException.
                returnCode = ExecuteMethodInfo.Invoke(Me, oParameters)
            End If
        Catch oException As Exception
            ' Error
            Raise_Message(Utils_Errors.FormatError(oException), gfInterface.egfMessageCodes.Error_)
        End Try


        Return returnCode

    End Function

End Class
