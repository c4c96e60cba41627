Imports System.Configuration
Imports System.Data.Common

Namespace samm_datos
    ''' <summary>
    ''' The one path to the database: the provider and connection string named "samm" in the
    ''' configuration file. Values always travel as parameters @p0, @p1, ...
    ''' </summary>
    Public Class conexion

        Public Shared Function f_dbc_abrir() As DbConnection
            Dim l_cfg As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("samm")
            Dim l_dbc As DbConnection = DbProviderFactories.GetFactory(l_cfg.ProviderName).CreateConnection()
            l_dbc.ConnectionString = l_cfg.ConnectionString
            l_dbc.Open()
            Return l_dbc
        End Function

        Private Shared Function f_cmd_crear(ByVal p_dbc As DbConnection, ByVal p_str_sql As String, ByVal p_obj_parametros() As Object) As DbCommand
            Dim l_cmd As DbCommand = p_dbc.CreateCommand()
            l_cmd.CommandText = p_str_sql
            For l_int As Integer = 0 To p_obj_parametros.Length - 1
                Dim l_par As DbParameter = l_cmd.CreateParameter()
                l_par.ParameterName = "@p" & l_int
                l_par.Value = If(p_obj_parametros(l_int), DBNull.Value)
                l_cmd.Parameters.Add(l_par)
            Next
            Return l_cmd
        End Function

        ''' <summary>
        ''' SQL condition: the row's eid is one of the companies held by parameter @p&lt;n&gt;
        ''' ("1" or "1,2"); an empty value lets every company through.
        ''' </summary>
        Public Shared Function f_str_condicionEmpresa(ByVal p_int_parametro As Integer) As String
            Return "(@p{0}='' or instr(','||@p{0}||',', ','||eid||',')>0)".Replace("{0}", p_int_parametro.ToString())
        End Function

        ''' <summary>Rows of a query.</summary>
        Public Shared Function f_dtt_consultar(ByVal p_str_sql As String, ByVal ParamArray p_obj_parametros() As Object) As DataTable
            Dim l_dtt As New DataTable
            Using l_dbc As DbConnection = f_dbc_abrir()
                Using l_cmd As DbCommand = f_cmd_crear(l_dbc, p_str_sql, p_obj_parametros)
                    l_dtt.Load(l_cmd.ExecuteReader())
                    ' Load takes the table's keys from the reader; callers add rows of their own to the result.
                    l_dtt.Constraints.Clear()
                End Using
            End Using
            Return l_dtt
        End Function

        ''' <summary>Runs a statement and returns the rows it touched.</summary>
        Public Shared Function f_int_ejecutar(ByVal p_str_sql As String, ByVal ParamArray p_obj_parametros() As Object) As Integer
            Using l_dbc As DbConnection = f_dbc_abrir()
                Using l_cmd As DbCommand = f_cmd_crear(l_dbc, p_str_sql, p_obj_parametros)
                    Return l_cmd.ExecuteNonQuery()
                End Using
            End Using
        End Function

    End Class
End Namespace
