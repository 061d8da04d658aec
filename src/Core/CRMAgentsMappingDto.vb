Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' One agent group and the agents that go with it, as the Agent Mapping page saves (MODE "S")
    ''' or deletes them.
    ''' </summary>
    Public Class CRMAgentsMappingDto
        Public Property SGCode As Integer
        Public Property MODE As String
        Public Property CRMAgents As List(Of CRMAgents)
    End Class

    ''' <summary>One agent of a mapping: crmAgents holds the agent's code (US_CODE).</summary>
    Public Class CRMAgents
        Public Property crmAgents As String
    End Class
End Namespace
