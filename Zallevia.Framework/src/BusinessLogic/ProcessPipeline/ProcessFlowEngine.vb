Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic.ProcessPipeline

  ''' <summary>A step of a process flow: configured, given its input properties, then run.</summary>
  Public Interface IProcessComponent
    Sub Config(app As ZalleviaApplication)
    ReadOnly Property Properties As ZalleviaProperties
    ''' <summary>Returns the step's result code.</summary>
    Function Run() As String
  End Interface

  Public Class ProcessFlowResult
    Public Property IsSuccess As Boolean
    Public Property ResultCode As String
    Public Property UserErrorMessage As String
    Public Property ErrorMessage As String
  End Class

  ''' <summary>Runs a process flow's steps from the database, in sequence, on the caller's thread.</summary>
  Public Class ProcessFlowEngine

    Public Shared Function ExecuteProcessFlow(app As ZalleviaApplication, processFlowID As Long, context As ZalleviaContext) As ProcessFlowResult
      Return ExecuteProcessFlow(app, processFlowID, Nothing, context, True)
    End Function

    ''' <summary>
    ''' Each step's input properties come from the context's properties (or literal values) as the
    ''' step's configuration maps them. A step whose result code is not one of its success codes, or
    ''' that throws, ends the flow as failed. The flow's result code is the last step's.
    ''' </summary>
    Public Shared Function ExecuteProcessFlow(app As ZalleviaApplication, processFlowID As Long, caller As Object, context As ZalleviaContext, synchronous As Boolean) As ProcessFlowResult
      Dim result As New ProcessFlowResult
      Dim data As New DataAction(app.UserCredentials)
      Try
        Dim steps = data.GetDataTableParametrized("SELECT * FROM ProcessFlowSteps WHERE ProcessFlowID = @ID ORDER BY Sequence, ID",
          CommandType.Text, {data.GetDataParameter("@ID", SqlDbType.BigInt, processFlowID)}).Rows
        If steps.Count = 0 Then
          result.ErrorMessage = "Process flow " & processFlowID & " has no steps."
          Return result
        End If
        For Each stepRow As DataRow In steps
          Dim component = CType(CreateInstanceFromName(CStr(stepRow("AssemblyName")), CStr(stepRow("ClassName"))), IProcessComponent)
          component.Config(app)
          Dim inputs = data.GetDataTableParametrized("SELECT * FROM ProcessFlowStepProperties WHERE ProcessFlowStepID = @ID ORDER BY ID",
            CommandType.Text, {data.GetDataParameter("@ID", SqlDbType.BigInt, stepRow("ID"))}).Rows
          For Each input As DataRow In inputs
            component.Properties.AddProperty(CStr(input("Name")),
              If(IsDBNull(input("ContextProperty")), If(IsDBNull(input("Value")), Nothing, input("Value")), context.Properties.GetProperty(CStr(input("ContextProperty")))))
          Next
          result.ResultCode = component.Run()
          Dim codes = If(IsDBNull(stepRow("SuccessResultCodes")), Nothing, CStr(stepRow("SuccessResultCodes")).Split(","c).Select(Function(c) c.Trim()).ToArray())
          If codes IsNot Nothing AndAlso Not codes.Contains(result.ResultCode) Then
            result.ErrorMessage = "Step " & CStr(stepRow("ClassName")) & " returned result code " & result.ResultCode & "."
            Return result
          End If
        Next
        result.IsSuccess = True
      Catch ex As Exception
        ExceptionManagement.ExceptionManager.Publish(ex)
        result.IsSuccess = False
        result.ErrorMessage = ex.Message
      End Try
      Return result
    End Function
  End Class

End Namespace
