Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  用於檢視當地語系化的字串等資源的強式類型資源類別等等。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  傳回這個類別使用的快取的 ResourceManager 執行個體。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SMessage.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  使用這個強式類型資源類別，為所有資源查閱
        '''  覆寫目前執行緒的 CurrentUICulture 屬性。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  查詢類似 對象 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 對象() As String
            Get
                Return ResourceManager.GetString("對象", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 已無未閱讀留言 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 已無未閱讀留言() As String
            Get
                Return ResourceManager.GetString("已無未閱讀留言", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 您沒有新的留言 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 您沒有新的留言() As String
            Get
                Return ResourceManager.GetString("您沒有新的留言", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 您的訊息在 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 您的訊息在() As String
            Get
                Return ResourceManager.GetString("您的訊息在", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 您的訊息已經發送成功 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 您的訊息已經發送成功() As String
            Get
                Return ResourceManager.GetString("您的訊息已經發送成功", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 清除完畢 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 清除完畢() As String
            Get
                Return ResourceManager.GetString("清除完畢", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 留言時間 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 留言時間() As String
            Get
                Return ResourceManager.GetString("留言時間", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 留言者 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 留言者() As String
            Get
                Return ResourceManager.GetString("留言者", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 確定放棄此次編輯 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 確定放棄此次編輯() As String
            Get
                Return ResourceManager.GetString("確定放棄此次編輯", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 被閱讀了 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 被閱讀了() As String
            Get
                Return ResourceManager.GetString("被閱讀了", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 訊息內容 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 訊息內容() As String
            Get
                Return ResourceManager.GetString("訊息內容", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 這是簽收回條 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 這是簽收回條() As String
            Get
                Return ResourceManager.GetString("這是簽收回條", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 這裡輸入您的留言 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 這裡輸入您的留言() As String
            Get
                Return ResourceManager.GetString("這裡輸入您的留言", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  查詢類似 閱讀時間 的本地化字串。
        '''</summary>
        Friend ReadOnly Property 閱讀時間() As String
            Get
                Return ResourceManager.GetString("閱讀時間", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
