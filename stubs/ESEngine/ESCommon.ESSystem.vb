' Stand-in for the ESCommon types that 006_ESSystem (the interop of the system-administration server) names:
' the class interfaces _IDBAccessor and _IRecordset, DDTables, and the time units of a schedule.
Namespace ESCommon

    Public Interface _IDBAccessor
    End Interface

    Partial Public Interface IDBAccessor
        Inherits _IDBAccessor
    End Interface

    Public Interface _IRecordset
    End Interface

    Partial Public Interface IRecordset
        Inherits _IRecordset
    End Interface

    ''' <summary>A data source's tables; 006 only names it.</summary>
    Public Interface DDTables
    End Interface

    ''' <summary>The cycle of a schedule (day, week, month) and the unit of its interval (minute, hour).</summary>
    Public Enum CESEnum_TimeUnit
        Esp_Day = 0
        Esp_Week = 1
        Esp_Month = 2
        Esp_Minute = 3
        Esp_Hour = 4
    End Enum

    Partial Public Class IMA
        ''' <summary>Puts a message for the application server into the store's IM queue (es_imq).</summary>
        Private Shared Sub Queue(ByVal msg As MsgInfo)
            Store.Exec("insert into es_imq (fromId, esop, body, creTime) values (@p0, @p1, @p2, @p3)", msg.fromJid, CInt(msg.esop), msg.body, Store.Now())
        End Sub
    End Class

End Namespace
