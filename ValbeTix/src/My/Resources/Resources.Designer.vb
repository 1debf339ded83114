Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ValbeTix.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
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
        
        '''<summary>
        '''  Looks up a localized string similar to ALARM.ENGMSG.txt.
        '''</summary>
        Friend ReadOnly Property ALARMENGMSG() As String
            Get
                Return ResourceManager.GetString("ALARMENGMSG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Communication.XML.
        '''</summary>
        Friend ReadOnly Property CommunicationXML() As String
            Get
                Return ResourceManager.GetString("CommunicationXML", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;?xml version=&quot;1.0&quot; encoding=&quot;utf-8&quot; ?&gt;
        '''&lt;languages&gt;
        '''	&lt;error_msgs&gt;
        '''		&lt;language name=&quot;english&quot;&gt;
        '''			&lt;msg id=&quot;0&quot;&gt;
        '''				General Message - No Error is defined for this index
        '''			&lt;/msg&gt;
        '''		&lt;/language&gt;
        '''	&lt;/error_msgs&gt;
        '''	&lt;system_msgs&gt;
        '''		&lt;language name=&quot;english&quot;&gt;
        '''			&lt;msg id=&quot;1&quot;&gt;
        '''				Controller {0} Found
        '''			&lt;/msg&gt;
        '''			&lt;msg id=&quot;2&quot;&gt;
        '''				Controller {0} Info:
        '''				Generation Format: {1}
        '''				Model: {2}
        '''				Software Version: {3}
        '''				Front Tables Version: {4}
        '''				Rear Tables Version:  [rest of string was truncated]&quot;;.
        '''</summary>
        Friend ReadOnly Property msgTables() As String
            Get
                Return ResourceManager.GetString("msgTables", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
