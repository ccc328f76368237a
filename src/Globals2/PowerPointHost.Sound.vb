Namespace Globals2
Partial Friend Module PowerPointHost
    Friend Sub 朗读()
        Throw New NotImplementedException()
    End Sub

    Friend Sub 上一段()
        Throw New NotImplementedException()
    End Sub

    Friend Sub 下一段()
        Throw New NotImplementedException()
    End Sub

    Friend Sub 停止朗读()
        Throw New NotImplementedException()
    End Sub

    Friend Sub 听图说话()
        Throw New NotImplementedException()
    End Sub

End Module
End Namespace
