''' <summary>
''' Data access for closing periods: SystemConf's LastEndPeriod value and the EndPeriod flag of
''' Transac_Header. A period is a month as the first seven characters of DocDate ("yyyy/MM").
''' </summary>
Public Class EndPeriod
    Inherits ParameterDatabase

    Private Const LastEndPeriodName As String = "LastEndPeriod"

    ''' <summary>SystemConf's LastEndPeriod value, decrypted as SysConf reads it; "" when there is none.</summary>
    Public Function Get_SystemConf_LastEndPeriod() As String
        Return New SysConf().Get_SystemConfig_Value1(LastEndPeriodName)
    End Function

    ''' <summary>
    ''' Records the period as SystemConf's LastEndPeriod, Value1 encrypted as SysConf stores its values.
    ''' </summary>
    Public Function Save_SystemConf_LastEndPeriod(ByVal period As String) As Boolean
        Dim conf As New SysConf
        Dim record As New SysConf.SystemConf
        If Not conf.Get_SystemConf(record, LastEndPeriodName) Then Return False
        If Not record.IsRecord Then record.Seq = conf.Get_MaxSeq
        Using des As New Global.System.Security.Cryptography.TripleDESCryptoServiceProvider
            Dim plain As Byte() = Global.System.Text.Encoding.UTF8.GetBytes(period)
            record.Value1 = Convert.ToBase64String(des.CreateEncryptor(SimpleTripleDES.Key, SimpleTripleDES.IV).TransformFinalBlock(plain, 0, plain.Length))
        End Using
        record.Value2 = ""
        record.Value3 = ""
        Return conf.Save_SystemConf(record)
    End Function

    ''' <summary>
    ''' Flags the period's documents that Select_EndPeriod counts as open (DocStatus not C or N,
    ''' EndPeriod 0) as ended; returns how many.
    ''' </summary>
    Public Function Close_Period(ByVal period As String) As Integer
        Return Execute("UPDATE Transac_Header SET EndPeriod = 1 WHERE LEFT(DocDate,7) = ? AND DocStatus NOT IN ('C','N') AND EndPeriod = 0", period)
    End Function
End Class
