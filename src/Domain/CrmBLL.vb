Imports System.Configuration
Imports Cylaza.Mediware.CAS.Core
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' The Agent Mapping page's data on PostgreSQL (App_Data/schema.sql), through the connection
    ''' string "CRM" in web.config. Values go in as parameters @p0, @p1 and so on.
    ''' </summary>
    Public Class CrmBLL
        ''' <summary>SGC_DESC, USC_NAME, SG_CODE and US_CODE of each mapping of a group, or of all
        ''' groups for 0.</summary>
        Public Function LoadAgentsDetails(groupCode As Integer) As DataTable
            Return Query("SELECT g.sgc_desc, a.usc_name, m.sg_code, m.us_code FROM crm_agent_mapping m" &
                         " JOIN crm_agent_groups g ON g.sg_code = m.sg_code JOIN crm_agents a ON a.us_code = m.us_code" &
                         " WHERE @p0 = 0 OR m.sg_code = @p0 ORDER BY g.sgc_desc, a.usc_name", groupCode)
        End Function

        ''' <summary>AgentName and AgentCode of the agents mapped to a group.</summary>
        Public Function GetMappedAgents(groupCode As Integer) As DataTable
            Return Query("SELECT a.usc_name AS ""AgentName"", a.us_code AS ""AgentCode"" FROM crm_agent_mapping m" &
                         " JOIN crm_agents a ON a.us_code = m.us_code WHERE m.sg_code = @p0 ORDER BY a.usc_name", groupCode)
        End Function

        ''' <summary>USC_NAME and US_CODE of the agents whose upper-cased name contains the filter. The
        ''' filter comes upper-cased with its quotes doubled for SQL text; as a parameter it takes them
        ''' single again.</summary>
        Public Function LoadAgents(filter As String) As DataTable
            Return Query("SELECT usc_name, us_code FROM crm_agents WHERE strpos(upper(usc_name), @p0) > 0 ORDER BY usc_name",
                         filter.Replace("''", "'"))
        End Function

        ''' <summary>SGC_DESC and SG_CODE of the groups whose upper-cased name contains the filter, given
        ''' as to LoadAgents.</summary>
        Public Function LoadGroups(filter As String) As DataTable
            Return Query("SELECT sgc_desc, sg_code FROM crm_agent_groups WHERE strpos(upper(sgc_desc), @p0) > 0 ORDER BY sgc_desc",
                         filter.Replace("''", "'"))
        End Function

        ''' <summary>MODE "S" makes the dto's agents the group's agents, in one transaction. Returns
        ''' "True", or "False" when the database refuses them (an unknown group or agent).</summary>
        Public Function SaveCRMAgentMapping(dto As CRMAgentsMappingDto) As String
            If dto.MODE <> "S" Then Return "False"
            Using con As NpgsqlConnection = Open(), tran As NpgsqlTransaction = con.BeginTransaction()
                Try
                    Command(con, "DELETE FROM crm_agent_mapping WHERE sg_code = @p0", dto.SGCode).ExecuteNonQuery()
                    For Each agent As CRMAgents In dto.CRMAgents
                        Command(con, "INSERT INTO crm_agent_mapping (sg_code, us_code) VALUES (@p0, @p1)", dto.SGCode, agent.crmAgents).ExecuteNonQuery()
                    Next
                    tran.Commit()
                    Return "True"
                Catch ex As PostgresException
                    Return "False"
                End Try
            End Using
        End Function

        ''' <summary>Deletes the mappings of the dto's group to each of its agents.</summary>
        Public Sub DelCRMAgentMapping(dto As CRMAgentsMappingDto)
            Using con As NpgsqlConnection = Open()
                Command(con, "DELETE FROM crm_agent_mapping WHERE sg_code = @p0 AND us_code = ANY(@p1)",
                        dto.SGCode, dto.CRMAgents.Select(Function(agent) agent.crmAgents).ToArray()).ExecuteNonQuery()
            End Using
        End Sub

        Private Shared Function Open() As NpgsqlConnection
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CRM").ConnectionString)
            con.Open()
            Return con
        End Function

        Private Shared Function Command(con As NpgsqlConnection, sql As String, ParamArray values As Object()) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, values(i))
            Next
            Return cmd
        End Function

        Private Shared Function Query(sql As String, ParamArray values As Object()) As DataTable
            Dim table As New DataTable
            Using con As NpgsqlConnection = Open(), reader As NpgsqlDataReader = Command(con, sql, values).ExecuteReader()
                table.Load(reader)
            End Using
            Return table
        End Function
    End Class
End Namespace
