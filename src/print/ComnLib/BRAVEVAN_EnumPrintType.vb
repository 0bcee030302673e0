Namespace ComnLib
    ''' <summary>
    ''' 打印类型：frmPrintSelect 的默认值 0 即普通图打印（NoPrint），此时 PrintView 提供模板选择或打印设置。
    ''' </summary>
    Public Enum BRAVEVAN_EnumPrintType
        NoPrint = 0
    End Enum
End Namespace
