Imports Xunit

''' <summary>The shared Oracle helper modules, called as their own callers call them.</summary>
Public Class HelperTests

    <Fact>
    Public Sub StatementChecks_GoByWholeKeywordsAndNames()
        ' A select nested inside a delete still classes the statement as a delete, and a statement
        ' led by no recognised keyword comes back as eOther.
        Assert.Equal(basOracle.eSQLMode.eDelete, basOracle.pChkSQLtoSelect("delete from t where id in (select id from s)"))
        Assert.Equal(basOracle.eSQLMode.eOther, basOracle.pChkSQLtoSelect("drop table shop"))

        Try
            ' A word list holding only an empty string must not match every statement, so a plain
            ' select gives failed.
            basOracleODP.pstrOracleDicWord = {""}
            Assert.Equal(basComm.eRetCode.failed, basOracleODP.pChkSQLtoDictionary(Nothing, "select * from emp"))
            ' 'tab' inside 'table' is not a whole name, so the create gives failed, while
            ' upper-case USER_TABLES still matches 'user_tables'.
            basOracleODP.pstrOracleDicWord = {"tab", "user_tables"}
            Assert.Equal(basComm.eRetCode.failed, basOracleODP.pChkSQLtoDictionary(Nothing, "create table emp (id int)"))
            Assert.Equal(basComm.eRetCode.ok, basOracleODP.pChkSQLtoDictionary(Nothing, "select * from USER_TABLES"))
        Finally
            ' The word list is shared state, so it is set back to Nothing even when an assertion
            ' throws.
            basOracleODP.pstrOracleDicWord = Nothing
        End Try
    End Sub

End Class
