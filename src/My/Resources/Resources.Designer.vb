Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  一个强类型的资源类，用于查找本地化的字符串等。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  返回此类使用的缓存的 ResourceManager 实例。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("AutoMV.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  使用此强类型资源类，为所有资源查找
        '''  重写当前线程的 CurrentUICulture 属性。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property _stop() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_stop", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property bjtp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bjtp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cancel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cancel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property gc1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gc1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property gc2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gc2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property gp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property jptb() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("jptb", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ok() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ok", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property seekBd() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("seekBd", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property seekBz() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("seekBz", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property tick() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("tick", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property wddl() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wddl", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property wjj() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wjj", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property wltp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wltp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property yp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("yp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 一堆向日花线条() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("一堆向日花线条", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 一队卡通人物() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("一队卡通人物", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 一队小孩跑线条() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("一队小孩跑线条", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 三人乐队() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("三人乐队", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 三人跳绳() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("三人跳绳", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 三人跳舞() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("三人跳舞", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 三叶花瓣() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("三叶花瓣", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 三燕盘旋() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("三燕盘旋", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 上箭头() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("上箭头", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 下箭头() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("下箭头", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 中花两伸闪光线() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("中花两伸闪光线", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 二鸟三花闪光线() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("二鸟三花闪光线", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 光影舞台() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("光影舞台", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 六人乐队() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("六人乐队", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 六人跳舞() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("六人跳舞", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 动感音箱() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("动感音箱", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 卡通歌手() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("卡通歌手", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 双鸟齐飞() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("双鸟齐飞", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 向日花线条() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("向日花线条", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 四人舞() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("四人舞", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 女子乐队() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("女子乐队", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 小狗来回线条() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("小狗来回线条", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 小草动线条() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("小草动线条", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 左比翼双飞() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("左比翼双飞", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 左爱神() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("左爱神", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 弹吉它线条() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("弹吉它线条", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 拉帘() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("拉帘", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 星光炸开() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("星光炸开", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 月亮之上() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("月亮之上", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 杂花线条() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("杂花线条", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 杆上挂木偶() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("杆上挂木偶", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 母鸡带仔() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("母鸡带仔", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 流动音符2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("流动音符2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 流动音符2静() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("流动音符2静", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 男鼓乐队() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("男鼓乐队", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 红幕布() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("红幕布", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 红色星光() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("红色星光", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 线条小组() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("线条小组", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 绿色星光() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("绿色星光", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 蘑菇线条() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("蘑菇线条", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 跳动音符线条() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("跳动音符线条", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 金发天使() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("金发天使", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 闪星光的花() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("闪星光的花", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 青色星光() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("青色星光", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 音符红() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("音符红", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 音符绿() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("音符绿", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 音符青() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("音符青", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 音符黄() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("音符黄", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 黄底音符() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("黄底音符", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 黄昏流星() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("黄昏流星", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property 黄色星光() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("黄色星光", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
