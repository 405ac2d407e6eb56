' Gives the database's table and column names as string constants, with one class per table. Each
' class holds its table name in tblname and one constant per column. Every constant's value equals
' its own name, and each column carries its table's three-letter prefix, for example md1_ or adr_.
' The classes hold no state and no methods.
Namespace db
    ''' <summary>
    ''' System table.
    ''' </summary>
    Public Class stmtbl
        ''' <summary>
        ''' The value must match the table's name in the database. Changing it here changes only the
        ''' text the program uses and does not rename the table.
        ''' </summary>
        Public Const tblname As String = "stmtbl"
        Public Const stm_name As String = "stm_name"
        Public Const stm_dataver As String = "stm_dataver"
    End Class

    ''' <summary>
    ''' Tree view table.
    ''' </summary>
    Public Class trvtbl
        Public Const tblname As String = "trvtbl"
        ''' <summary>
        ''' This table has a single column besides its name.
        ''' </summary>
        Public Const trv_xml As String = "trv_xml"
    End Class

    ''' <summary>
    ''' Mail header table.
    ''' </summary>
    Public Class md1tbl
        Public Const tblname As String = "md1tbl"
        Public Const md1_id As String = "md1_id"
        ''' <summary>
        ''' These header columns are named after standard mail header fields (From, Sender,
        ''' Reply-To, To, Cc, Bcc, Subject, Message-ID, In-Reply-To, References).
        ''' </summary>
        Public Const md1_from As String = "md1_from"
        Public Const md1_sender As String = "md1_sender"
        Public Const md1_replyto As String = "md1_replyto"
        Public Const md1_to As String = "md1_to"
        Public Const md1_cc As String = "md1_cc"
        Public Const md1_bcc As String = "md1_bcc"
        Public Const md1_subject As String = "md1_subject"
        Public Const md1_messageid As String = "md1_messageid"
        Public Const md1_inreplyto As String = "md1_inreplyto"
        Public Const md1_references As String = "md1_references"
        Public Const md1_date1 As String = "md1_date1"
        Public Const md1_date2 As String = "md1_date2"
        Public Const md1_date3 As String = "md1_date3"
        Public Const md1_size As String = "md1_size"
        Public Const md1_attachment As String = "md1_attachment"
        Public Const md1_opened As String = "md1_opened"
        Public Const md1_permitedit As String = "md1_permitedit"
        Public Const md1_permitsend As String = "md1_permitsend"
        Public Const md1_nodeid As String = "md1_nodeid"
    End Class

    ''' <summary>
    ''' Mail body table.
    ''' </summary>
    Public Class md2tbl
        Public Const tblname As String = "md2tbl"
        Public Const md2_id As String = "md2_id"
        Public Const md2_text As String = "md2_text"
        Public Const md2_type As String = "md2_type"
        Public Const md2_filename As String = "md2_filename"
        Public Const md2_encoding As String = "md2_encoding"
        Public Const md2_cacheid As String = "md2_cacheid"
    End Class

    ''' <summary>
    ''' UID table.
    ''' </summary>
    Public Class uidtbl
        Public Const tblname As String = "uidtbl"
        ''' <summary>
        ''' The table defines only one column.
        ''' </summary>
        Public Const uid_id As String = "uid_id"
    End Class

    ''' <summary>
    ''' Address table.
    ''' </summary>
    Public Class adrtbl
        Public Const tblname As String = "adrtbl"
        Public Const adr_id As String = "adr_id"
        Public Const adr_name As String = "adr_name"
        Public Const adr_email As String = "adr_email"
    End Class

    ''' <summary>
    ''' Signature table.
    ''' </summary>
    Public Class sgntbl
        Public Const tblname As String = "sgntbl"
        Public Const sgn_id As String = "sgn_id"
        Public Const sgn_name As String = "sgn_name"
        Public Const sgn_body As String = "sgn_body"
    End Class
End Namespace
