''' <summary>
''' Holds one shared setting, TabControlMax, initialised to 1024.
''' </summary>
Module mydata

    'タブ最大数0:上限なし
    Public TabControlMax As Integer = 1024
End Module
