''' <summary>
''' アプリケーション全体で共有するオブジェクト
''' </summary>
Public Module MainModule
    ''' <summary>アプリケーションオブジェクト (起動処理が生成し、MDIMainForm の Load で InitMyApplication する)</summary>
    Public MyApp As AppUtility.CMyApp
End Module
