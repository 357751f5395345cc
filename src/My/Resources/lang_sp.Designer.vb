Namespace My.Resources
    
    '''<summary>
    '''  Clase de recurso fuertemente tipado, para buscar cadenas traducidas, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class lang_sp
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Devuelve la instancia de ResourceManager almacenada en caché utilizada por esta clase.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MELMELIX.lang_sp", GetType(lang_sp).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Reemplaza la propiedad CurrentUICulture del subproceso actual para todas las
        '''  búsquedas de recursos mediante esta clase de recurso fuertemente tipado.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddMedia_BtnAdd() As String
            Get
                Return ResourceManager.GetString("dlgAddMedia_BtnAdd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddMedia_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgAddMedia_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cambiar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddMedia_BtnChange() As String
            Get
                Return ResourceManager.GetString("dlgAddMedia_BtnChange", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddMedia_BtnModify() As String
            Get
                Return ResourceManager.GetString("dlgAddMedia_BtnModify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Alias:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddMedia_LblAlias() As String
            Get
                Return ResourceManager.GetString("dlgAddMedia_LblAlias", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Archivo.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddMedia_LblModify() As String
            Get
                Return ResourceManager.GetString("dlgAddMedia_LblModify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Nombre:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddMedia_LblName() As String
            Get
                Return ResourceManager.GetString("dlgAddMedia_LblName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Abrir archivo mp3:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddMedia_LblOpen() As String
            Get
                Return ResourceManager.GetString("dlgAddMedia_LblOpen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir Medio.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddMedia_Title() As String
            Get
                Return ResourceManager.GetString("dlgAddMedia_Title", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Editar Medio.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddMedia_Title2() As String
            Get
                Return ResourceManager.GetString("dlgAddMedia_Title2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOUTChannel_BtnAdd() As String
            Get
                Return ResourceManager.GetString("dlgAddOUTChannel_BtnAdd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOUTChannel_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgAddOUTChannel_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOUTChannel_BtnModify() As String
            Get
                Return ResourceManager.GetString("dlgAddOUTChannel_BtnModify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal de Salida N:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOUTChannel_Channel() As String
            Get
                Return ResourceManager.GetString("dlgAddOUTChannel_Channel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Nombre:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOUTChannel_Name() As String
            Get
                Return ResourceManager.GetString("dlgAddOUTChannel_Name", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a On/Off.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOUTChannel_Switch() As String
            Get
                Return ResourceManager.GetString("dlgAddOUTChannel_Switch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir Canal de Salida.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOUTChannel_Title1() As String
            Get
                Return ResourceManager.GetString("dlgAddOUTChannel_Title1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar Canal de Salida.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOUTChannel_Title2() As String
            Get
                Return ResourceManager.GetString("dlgAddOUTChannel_Title2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_BtnAdd() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_BtnAdd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Eliminar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_BtnDelete() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_BtnDelete", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_BtnModify() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_BtnModify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Dentro del retardo evento &apos;ON&apos;....
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_CheckboxText() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_CheckboxText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Retardo.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_Delay() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_Delay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Observaciones.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_Notes() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_Notes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Estado.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_State() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_State", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a OFF.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_StateButton1() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_StateButton1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a ON.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_StateButton2() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_StateButton2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Dècimas de hora.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_Tenth() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_Tenth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Hora.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_Time() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_Time", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir punto valor ON/OFF.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_Title1() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_Title1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar punto valor ON/OFF.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddOutPoint_Title2() As String
            Get
                Return ResourceManager.GetString("dlgAddOutPoint_Title2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMChannel_Cancel() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMChannel_Cancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal PWM N:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMChannel_Channel() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMChannel_Channel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMChannel_CmdAdd1() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMChannel_CmdAdd1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMChannel_CmdAdd2() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMChannel_CmdAdd2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property dlgAddPWMChannel_CmdAdd3() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMChannel_CmdAdd3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Nombre:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMChannel_Name() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMChannel_Name", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a On/Off.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMChannel_Switch() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMChannel_Switch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir Canal PWM.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMChannel_Title1() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMChannel_Title1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar Canal PWM.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMChannel_Title2() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMChannel_Title2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMChannel_Title3() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMChannel_Title3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_BtnAdd() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_BtnAdd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Eliminar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_BtnDelete() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_BtnDelete", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_BtnModify() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_BtnModify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Dentro del retardo evento &apos;ON&apos;....
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_CheckboxText() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_CheckboxText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Retardo.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_Delay() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_Delay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Observaciones.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_Notes() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_Notes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Dècimas de hora.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_Tenth() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_Tenth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Hora.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_Time() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_Time", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir punto valor PWM.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_Title1() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_Title1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar punto valor PWM.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_Title2() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_Title2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Valor.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddPWMPoint_Value() As String
            Get
                Return ResourceManager.GetString("dlgAddPWMPoint_Value", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBChannel_BtnAdd() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBChannel_BtnAdd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBChannel_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBChannel_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBChannel_BtnModify() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBChannel_BtnModify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal RGB N:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBChannel_Channel() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBChannel_Channel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Nombre:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBChannel_Name() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBChannel_Name", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal Blue.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBChannel_Switch_B() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBChannel_Switch_B", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal Green.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBChannel_Switch_G() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBChannel_Switch_G", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal Red.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBChannel_Switch_R() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBChannel_Switch_R", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir Canal RGB.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBChannel_Title1() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBChannel_Title1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar Canal RGB.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBChannel_Title2() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBChannel_Title2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Azul:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_BlueColor() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_BlueColor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_BtnAdd() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_BtnAdd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Eliminar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_BtnDelete() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_BtnDelete", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_BtnModify() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_BtnModify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Calibrar Azul:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_CalibBlue() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_CalibBlue", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Calibrar Verde:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_CalibGreen() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_CalibGreen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Calibrar Rojo:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_CalibRed() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_CalibRed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Dentro del retardo evento &apos;ON&apos;....
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_CheckboxText() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_CheckboxText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Color:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_Color() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_Color", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Retardo.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_Delay() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_Delay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Verde:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_GreenColor() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_GreenColor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Observaciones.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_Notes() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_Notes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Rojo:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_RedColor() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_RedColor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Dècimas de hora.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_Tenth() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_Tenth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Hora.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_Time() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_Time", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir punto valor RGB.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_Title1() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_Title1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar punto valor RGB.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBPoint_Title2() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBPoint_Title2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWChannel_BtnAdd() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWChannel_BtnAdd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWChannel_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWChannel_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWChannel_BtnModify() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWChannel_BtnModify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal RGBW N:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWChannel_Channel() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWChannel_Channel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Nombre:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWChannel_Name() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWChannel_Name", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal Blue.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWChannel_Switch_B() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWChannel_Switch_B", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal Green.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWChannel_Switch_G() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWChannel_Switch_G", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal Red.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWChannel_Switch_R() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWChannel_Switch_R", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal White.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWChannel_Switch_W() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWChannel_Switch_W", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir Canal RGBW.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWChannel_Title1() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWChannel_Title1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar Canal RGBW.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWChannel_Title2() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWChannel_Title2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Azul:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_BlueColor() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_BlueColor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_BtnAdd() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_BtnAdd", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Eliminar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_BtnDelete() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_BtnDelete", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_BtnModify() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_BtnModify", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Calibrar Azul:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_CalibBlue() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_CalibBlue", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Calibrar Verde:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_CalibGreen() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_CalibGreen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Calibrar Rojo:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_CalibRed() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_CalibRed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Dentro del retardo evento &apos;ON&apos;....
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_CheckboxText() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_CheckboxText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Color RGB:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_ColorRGB() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_ColorRGB", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Color W:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_ColorW() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_ColorW", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Retardo.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_Delay() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_Delay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Verde:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_GreenColor() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_GreenColor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Observaciones.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_Notes() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_Notes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Rojo:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_RedColor() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_RedColor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Dècimas de hora.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_Tenth() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_Tenth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Hora.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_Time() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_Time", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir punto valor RGBW.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_Title1() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_Title1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modificar punto valor RGBW.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_Title2() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_Title2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Blanco:.
        '''</summary>
        Friend Shared ReadOnly Property dlgAddRGBWPoint_WhiteColor() As String
            Get
                Return ResourceManager.GetString("dlgAddRGBWPoint_WhiteColor", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgConfigWIFI_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgConfigWIFI_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Enviar.
        '''</summary>
        Friend Shared ReadOnly Property dlgConfigWIFI_BtnSend() As String
            Get
                Return ResourceManager.GetString("dlgConfigWIFI_BtnSend", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Configurar Conexión Wifi.
        '''</summary>
        Friend Shared ReadOnly Property dlgConfigWIFI_Title() As String
            Get
                Return ResourceManager.GetString("dlgConfigWIFI_Title", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Clave Wifi:.
        '''</summary>
        Friend Shared ReadOnly Property dlgConfigWIFI_WifiKey() As String
            Get
                Return ResourceManager.GetString("dlgConfigWIFI_WifiKey", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Redes Wifi Disponibles.
        '''</summary>
        Friend Shared ReadOnly Property dlgConfigWIFI_WifisAvailable() As String
            Get
                Return ResourceManager.GetString("dlgConfigWIFI_WifisAvailable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgDelayInitSec_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgDelayInitSec_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Aceptar.
        '''</summary>
        Friend Shared ReadOnly Property dlgDelayInitSec_BtnOk() As String
            Get
                Return ResourceManager.GetString("dlgDelayInitSec_BtnOk", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Segundos para retardar el inicio:.
        '''</summary>
        Friend Shared ReadOnly Property dlgDelayInitSec_SecondsToDelay() As String
            Get
                Return ResourceManager.GetString("dlgDelayInitSec_SecondsToDelay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Retardar inicio de todos los canales.
        '''</summary>
        Friend Shared ReadOnly Property dlgDelayInitSec_Title() As String
            Get
                Return ResourceManager.GetString("dlgDelayInitSec_Title", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgExport_cancel() As String
            Get
                Return ResourceManager.GetString("dlgExport_cancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Exportar.
        '''</summary>
        Friend Shared ReadOnly Property dlgExport_export() As String
            Get
                Return ResourceManager.GetString("dlgExport_export", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Nombre del Proyecto:.
        '''</summary>
        Friend Shared ReadOnly Property dlgExport_projectName() As String
            Get
                Return ResourceManager.GetString("dlgExport_projectName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Nombre Proyecto.
        '''</summary>
        Friend Shared ReadOnly Property dlgExport_projectNameDefault() As String
            Get
                Return ResourceManager.GetString("dlgExport_projectNameDefault", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Seleccione unidad a Exportar:.
        '''</summary>
        Friend Shared ReadOnly Property dlgExport_selectUnit() As String
            Get
                Return ResourceManager.GetString("dlgExport_selectUnit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Exportar Proyecto.
        '''</summary>
        Friend Shared ReadOnly Property dlgExport_title() As String
            Get
                Return ResourceManager.GetString("dlgExport_title", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Crear grupo.
        '''</summary>
        Friend Shared ReadOnly Property dlgGroups_BtCreateGroup() As String
            Get
                Return ResourceManager.GetString("dlgGroups_BtCreateGroup", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Eliminar grupo.
        '''</summary>
        Friend Shared ReadOnly Property dlgGroups_BtDeleteGroup() As String
            Get
                Return ResourceManager.GetString("dlgGroups_BtDeleteGroup", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Aceptar.
        '''</summary>
        Friend Shared ReadOnly Property dlgGroups_BtOk() As String
            Get
                Return ResourceManager.GetString("dlgGroups_BtOk", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canales sin grupo.
        '''</summary>
        Friend Shared ReadOnly Property dlgGroups_ChannelsWithoutGroup() As String
            Get
                Return ResourceManager.GetString("dlgGroups_ChannelsWithoutGroup", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Grupos.
        '''</summary>
        Friend Shared ReadOnly Property dlgGroups_Groups() As String
            Get
                Return ResourceManager.GetString("dlgGroups_Groups", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canales del Grupo.
        '''</summary>
        Friend Shared ReadOnly Property dlgGroups_GroupsChannels() As String
            Get
                Return ResourceManager.GetString("dlgGroups_GroupsChannels", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Editar Grupos.
        '''</summary>
        Friend Shared ReadOnly Property dlgGroups_Title() As String
            Get
                Return ResourceManager.GetString("dlgGroups_Title", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgImportChannel_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgImportChannel_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Importar.
        '''</summary>
        Friend Shared ReadOnly Property dlgImportChannel_BtnImport() As String
            Get
                Return ResourceManager.GetString("dlgImportChannel_BtnImport", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal Destino:.
        '''</summary>
        Friend Shared ReadOnly Property dlgImportChannel_DestChannelLabel() As String
            Get
                Return ResourceManager.GetString("dlgImportChannel_DestChannelLabel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Canal Origen:.
        '''</summary>
        Friend Shared ReadOnly Property dlgImportChannel_OrigChannelLabel() As String
            Get
                Return ResourceManager.GetString("dlgImportChannel_OrigChannelLabel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Selecciona los Canales a Importar.
        '''</summary>
        Friend Shared ReadOnly Property dlgImportChannel_Title() As String
            Get
                Return ResourceManager.GetString("dlgImportChannel_Title", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Alias:.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_Alias() As String
            Get
                Return ResourceManager.GetString("dlgInputs_Alias", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_BtnCancel() As String
            Get
                Return ResourceManager.GetString("dlgInputs_BtnCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Salvar.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_BtnSave() As String
            Get
                Return ResourceManager.GetString("dlgInputs_BtnSave", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Acciones del Flanco de Subida.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_Combo1() As String
            Get
                Return ResourceManager.GetString("dlgInputs_Combo1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Acciones del Flanco de Bajada.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_Combo2() As String
            Get
                Return ResourceManager.GetString("dlgInputs_Combo2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Acciones de Pulsación corta.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_Combo3() As String
            Get
                Return ResourceManager.GetString("dlgInputs_Combo3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Acciones de Pulsación Larga.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_Combo4() As String
            Get
                Return ResourceManager.GetString("dlgInputs_Combo4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Transiciones en ON.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_Combo5() As String
            Get
                Return ResourceManager.GetString("dlgInputs_Combo5", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Transiciones en OFF.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_Combo6() As String
            Get
                Return ResourceManager.GetString("dlgInputs_Combo6", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Flanco de bajada.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_FallingEdge() As String
            Get
                Return ResourceManager.GetString("dlgInputs_FallingEdge", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Entrada:.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_Input() As String
            Get
                Return ResourceManager.GetString("dlgInputs_Input", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Flanco de subida.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_RisingEdge() As String
            Get
                Return ResourceManager.GetString("dlgInputs_RisingEdge", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Semivelocidad (s):.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_Time() As String
            Get
                Return ResourceManager.GetString("dlgInputs_Time", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Configurar entrada dimmer.
        '''</summary>
        Friend Shared ReadOnly Property dlgInputs_Title() As String
            Get
                Return ResourceManager.GetString("dlgInputs_Title", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir accionmètrica de la entrada seleccionada.
        '''</summary>
        Friend Shared ReadOnly Property mainAddHDLRTooltip() As String
            Get
                Return ResourceManager.GetString("mainAddHDLRTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir canal de entrada.
        '''</summary>
        Friend Shared ReadOnly Property mainAddINTooltip() As String
            Get
                Return ResourceManager.GetString("mainAddINTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir medio.
        '''</summary>
        Friend Shared ReadOnly Property mainAddMediaTooltip() As String
            Get
                Return ResourceManager.GetString("mainAddMediaTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir canal de salida.
        '''</summary>
        Friend Shared ReadOnly Property mainAddOUTTooltip() As String
            Get
                Return ResourceManager.GetString("mainAddOUTTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir canal rojo/verde/azul.
        '''</summary>
        Friend Shared ReadOnly Property mainAddRGBTooltip() As String
            Get
                Return ResourceManager.GetString("mainAddRGBTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Añadir canal rojo/verde/azul+blanco.
        '''</summary>
        Friend Shared ReadOnly Property mainAddRGBWTooltip() As String
            Get
                Return ResourceManager.GetString("mainAddRGBWTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cursor.
        '''</summary>
        Friend Shared ReadOnly Property mainCanvasGraphCursorLabel() As String
            Get
                Return ResourceManager.GetString("mainCanvasGraphCursorLabel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a No hay canales seleccionados.
        '''</summary>
        Friend Shared ReadOnly Property mainCanvasGraphNoChannelSelected() As String
            Get
                Return ResourceManager.GetString("mainCanvasGraphNoChannelSelected", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a OFF.
        '''</summary>
        Friend Shared ReadOnly Property mainCanvasGraphOffState() As String
            Get
                Return ResourceManager.GetString("mainCanvasGraphOffState", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a ON.
        '''</summary>
        Friend Shared ReadOnly Property mainCanvasGraphOnState() As String
            Get
                Return ResourceManager.GetString("mainCanvasGraphOnState", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a (s).
        '''</summary>
        Friend Shared ReadOnly Property mainCanvasGraphStageTimeLabel() As String
            Get
                Return ResourceManager.GetString("mainCanvasGraphStageTimeLabel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Valor.
        '''</summary>
        Friend Shared ReadOnly Property mainCanvasGraphValueLabel() As String
            Get
                Return ResourceManager.GetString("mainCanvasGraphValueLabel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Clonar.
        '''</summary>
        Friend Shared ReadOnly Property mainCloneChannelTooltip() As String
            Get
                Return ResourceManager.GetString("mainCloneChannelTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Eliminar canal.
        '''</summary>
        Friend Shared ReadOnly Property mainDeleteChannelTooltip() As String
            Get
                Return ResourceManager.GetString("mainDeleteChannelTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Ir al siguiente punto en el dimmer.
        '''</summary>
        Friend Shared ReadOnly Property mainNextPointTooltip() As String
            Get
                Return ResourceManager.GetString("mainNextPointTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Siguiente página.
        '''</summary>
        Friend Shared ReadOnly Property mainNextTooltip() As String
            Get
                Return ResourceManager.GetString("mainNextTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Pausar reproducción.
        '''</summary>
        Friend Shared ReadOnly Property mainPauseTooltip() As String
            Get
                Return ResourceManager.GetString("mainPauseTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Reproducir.
        '''</summary>
        Friend Shared ReadOnly Property mainPlayTooltip() As String
            Get
                Return ResourceManager.GetString("mainPlayTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Ir al punto anterior en el dimmer.
        '''</summary>
        Friend Shared ReadOnly Property mainPrevPointTooltip() As String
            Get
                Return ResourceManager.GetString("mainPrevPointTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Página anterior.
        '''</summary>
        Friend Shared ReadOnly Property mainPrevTooltip() As String
            Get
                Return ResourceManager.GetString("mainPrevTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Rehacer.
        '''</summary>
        Friend Shared ReadOnly Property mainRedoTooltip() As String
            Get
                Return ResourceManager.GetString("mainRedoTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Parar reproducción.
        '''</summary>
        Friend Shared ReadOnly Property mainStopTooltip() As String
            Get
                Return ResourceManager.GetString("mainStopTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Deshacer.
        '''</summary>
        Friend Shared ReadOnly Property mainUndoTooltip() As String
            Get
                Return ResourceManager.GetString("mainUndoTooltip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Conectando...
        '''</summary>
        Friend Shared ReadOnly Property menu_Connecting() As String
            Get
                Return ResourceManager.GetString("menu_Connecting", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Desconectado.
        '''</summary>
        Friend Shared ReadOnly Property menu_ConnectionState1() As String
            Get
                Return ResourceManager.GetString("menu_ConnectionState1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Conectado.
        '''</summary>
        Friend Shared ReadOnly Property menu_ConnectionState2() As String
            Get
                Return ResourceManager.GetString("menu_ConnectionState2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Conectar.
        '''</summary>
        Friend Shared ReadOnly Property menu_ConnectToDevice() As String
            Get
                Return ResourceManager.GetString("menu_ConnectToDevice", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Desconectar.
        '''</summary>
        Friend Shared ReadOnly Property menu_DisconnectFromDevice() As String
            Get
                Return ResourceManager.GetString("menu_DisconnectFromDevice", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Actualizar.
        '''</summary>
        Friend Shared ReadOnly Property menu_Update() As String
            Get
                Return ResourceManager.GetString("menu_Update", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Conexión.
        '''</summary>
        Friend Shared ReadOnly Property menuConnection() As String
            Get
                Return ResourceManager.GetString("menuConnection", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Configurar WIFI.
        '''</summary>
        Friend Shared ReadOnly Property menuConnectionConfigWifi() As String
            Get
                Return ResourceManager.GetString("menuConnectionConfigWifi", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Conectar WIFI.
        '''</summary>
        Friend Shared ReadOnly Property menuConnectionConnectWifi() As String
            Get
                Return ResourceManager.GetString("menuConnectionConnectWifi", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Conectar.
        '''</summary>
        Friend Shared ReadOnly Property menuConnectionConnectWifiConnect() As String
            Get
                Return ResourceManager.GetString("menuConnectionConnectWifiConnect", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Dispositivo con IP:.
        '''</summary>
        Friend Shared ReadOnly Property menuConnectionConnectWifiIPAddr() As String
            Get
                Return ResourceManager.GetString("menuConnectionConnectWifiIPAddr", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Conectar Cable.
        '''</summary>
        Friend Shared ReadOnly Property menuConnectionConnectWire() As String
            Get
                Return ResourceManager.GetString("menuConnectionConnectWire", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Desconectar.
        '''</summary>
        Friend Shared ReadOnly Property menuConnectionDisconnect() As String
            Get
                Return ResourceManager.GetString("menuConnectionDisconnect", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Editar.
        '''</summary>
        Friend Shared ReadOnly Property menuEdit() As String
            Get
                Return ResourceManager.GetString("menuEdit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Limpiar canal.
        '''</summary>
        Friend Shared ReadOnly Property menuEditCleanChannel() As String
            Get
                Return ResourceManager.GetString("menuEditCleanChannel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Clonar canales.
        '''</summary>
        Friend Shared ReadOnly Property menuEditCloneChannel() As String
            Get
                Return ResourceManager.GetString("menuEditCloneChannel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Retardar Canales.
        '''</summary>
        Friend Shared ReadOnly Property menuEditDelayChannels() As String
            Get
                Return ResourceManager.GetString("menuEditDelayChannels", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Eliminar Canales.
        '''</summary>
        Friend Shared ReadOnly Property menuEditDeleteChannels() As String
            Get
                Return ResourceManager.GetString("menuEditDeleteChannels", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Editar grupos.
        '''</summary>
        Friend Shared ReadOnly Property menuEditGroups() As String
            Get
                Return ResourceManager.GetString("menuEditGroups", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Preferencias.
        '''</summary>
        Friend Shared ReadOnly Property menuEditPreferences() As String
            Get
                Return ResourceManager.GetString("menuEditPreferences", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Rehacer.
        '''</summary>
        Friend Shared ReadOnly Property menuEditRedo() As String
            Get
                Return ResourceManager.GetString("menuEditRedo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Deshacer.
        '''</summary>
        Friend Shared ReadOnly Property menuEditUndo() As String
            Get
                Return ResourceManager.GetString("menuEditUndo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Project.
        '''</summary>
        Friend Shared ReadOnly Property menuFile() As String
            Get
                Return ResourceManager.GetString("menuFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Exportar proyecto.
        '''</summary>
        Friend Shared ReadOnly Property menuFileExport() As String
            Get
                Return ResourceManager.GetString("menuFileExport", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Nuevo proyecto.
        '''</summary>
        Friend Shared ReadOnly Property menuFileNew() As String
            Get
                Return ResourceManager.GetString("menuFileNew", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Abrir proyecto.
        '''</summary>
        Friend Shared ReadOnly Property menuFileOpen() As String
            Get
                Return ResourceManager.GetString("menuFileOpen", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Guardar proyecto.
        '''</summary>
        Friend Shared ReadOnly Property menuFileSave() As String
            Get
                Return ResourceManager.GetString("menuFileSave", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Guardar proyecto como.
        '''</summary>
        Friend Shared ReadOnly Property menuFileSaveAs() As String
            Get
                Return ResourceManager.GetString("menuFileSaveAs", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Ayuda.
        '''</summary>
        Friend Shared ReadOnly Property menuHelp() As String
            Get
                Return ResourceManager.GetString("menuHelp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a About Software.
        '''</summary>
        Friend Shared ReadOnly Property menuHelpAboutSoftware() As String
            Get
                Return ResourceManager.GetString("menuHelpAboutSoftware", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Preferencias.
        '''</summary>
        Friend Shared ReadOnly Property menuPrefs() As String
            Get
                Return ResourceManager.GetString("menuPrefs", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Aceptar.
        '''</summary>
        Friend Shared ReadOnly Property menuPrefsAccept() As String
            Get
                Return ResourceManager.GetString("menuPrefsAccept", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Tiempo entre reproducciones (s).
        '''</summary>
        Friend Shared ReadOnly Property menuPrefsBetweenReprodTime() As String
            Get
                Return ResourceManager.GetString("menuPrefsBetweenReprodTime", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property menuPrefsCancel() As String
            Get
                Return ResourceManager.GetString("menuPrefsCancel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modo cíclico.
        '''</summary>
        Friend Shared ReadOnly Property menuPrefsCyclicMode() As String
            Get
                Return ResourceManager.GetString("menuPrefsCyclicMode", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Idioma.
        '''</summary>
        Friend Shared ReadOnly Property menuPrefsLang() As String
            Get
                Return ResourceManager.GetString("menuPrefsLang", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Modo reproducción al iniciar dispositivo.
        '''</summary>
        Friend Shared ReadOnly Property menuPrefsPlayOnStartMode() As String
            Get
                Return ResourceManager.GetString("menuPrefsPlayOnStartMode", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Ver.
        '''</summary>
        Friend Shared ReadOnly Property menuView() As String
            Get
                Return ResourceManager.GetString("menuView", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Cancelar.
        '''</summary>
        Friend Shared ReadOnly Property menuWifiCancelBtn() As String
            Get
                Return ResourceManager.GetString("menuWifiCancelBtn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Conectar.
        '''</summary>
        Friend Shared ReadOnly Property menuWifiConnectBtn() As String
            Get
                Return ResourceManager.GetString("menuWifiConnectBtn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Ip del dispositivo:.
        '''</summary>
        Friend Shared ReadOnly Property menuWifiIpLable() As String
            Get
                Return ResourceManager.GetString("menuWifiIpLable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Conectar con Wi-Fi.
        '''</summary>
        Friend Shared ReadOnly Property menuWifiTitle() As String
            Get
                Return ResourceManager.GetString("menuWifiTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Error al conectar. No se pudo encontrar el dispositivo en la red indicada.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText1() As String
            Get
                Return ResourceManager.GetString("msgBoxText1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Configure puertos wifi en la ventana de preferencias.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText10() As String
            Get
                Return ResourceManager.GetString("msgBoxText10", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a No hay puertos serie disponibles.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText11_1() As String
            Get
                Return ResourceManager.GetString("msgBoxText11_1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Configure el puerto serie para comunicarse con el dispositivo.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText11_2() As String
            Get
                Return ResourceManager.GetString("msgBoxText11_2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Puerto no disponible o eliminado.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText12_1() As String
            Get
                Return ResourceManager.GetString("msgBoxText12_1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Seleccione un puerto serie para comunicarse con el dispositivo.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText12_2() As String
            Get
                Return ResourceManager.GetString("msgBoxText12_2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a No se pudo obtener información de este dispositivo. Necesitas actualizar el firmware del mismo a la última versión. Actualiza antes de modificar ninguna configuración..
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText13() As String
            Get
                Return ResourceManager.GetString("msgBoxText13", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Para exportar el proyecto es necesario obtener información del dispositivo. Necesitas actualizar el firmware del mismo con la última versión. Actualiza antes de modificar ninguna configuración..
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText14() As String
            Get
                Return ResourceManager.GetString("msgBoxText14", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a No hay datos que exportar. El proyecto debe constar al menos de un canal de salida, cuyo número de puntos sea mayor que 2.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText15() As String
            Get
                Return ResourceManager.GetString("msgBoxText15", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Algun error a eliminado o modificado el proyecto. Suceso no comtemplado en  la aplicación..
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText16() As String
            Get
                Return ResourceManager.GetString("msgBoxText16", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Error al almacenar el archivo.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText16_1() As String
            Get
                Return ResourceManager.GetString("msgBoxText16_1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a No se pudo almacenar correctamente. El archivo de proyecto puede estar dañado..
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText16_2() As String
            Get
                Return ResourceManager.GetString("msgBoxText16_2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Conectado al dispositivo seleccionado con éxito..
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText2() As String
            Get
                Return ResourceManager.GetString("msgBoxText2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Desea sobrescribir el archivo?.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText3() As String
            Get
                Return ResourceManager.GetString("msgBoxText3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Desea sobrescribir el archivo?.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText4() As String
            Get
                Return ResourceManager.GetString("msgBoxText4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a No ha seleccionado ningún dispositivo a importar..
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText5() As String
            Get
                Return ResourceManager.GetString("msgBoxText5", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Error al conectar con el dispositivo. No se detetó ningún dispositivo en el puerto indicado..
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText6() As String
            Get
                Return ResourceManager.GetString("msgBoxText6", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Error al conectar con el dispositivo en el modo vinculado WIFI. Revise la configuración del dispositivo wifi y pruebe a restaurar el equipo..
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText7() As String
            Get
                Return ResourceManager.GetString("msgBoxText7", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Error al conectar con el dispositivo. Ya está conectado a otra red..
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText8_1() As String
            Get
                Return ResourceManager.GetString("msgBoxText8_1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Debe desconectarse en el modo wifi si desea conectarse con el cable, o viceversa..
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText8_2() As String
            Get
                Return ResourceManager.GetString("msgBoxText8_2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Se ha perdido la comunicación con el dispositivo.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText9_1() As String
            Get
                Return ResourceManager.GetString("msgBoxText9_1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Revise la conexión con el dispositivo..
        '''</summary>
        Friend Shared ReadOnly Property msgBoxText9_2() As String
            Get
                Return ResourceManager.GetString("msgBoxText9_2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Atención.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxTitle1() As String
            Get
                Return ResourceManager.GetString("msgBoxTitle1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Error.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxTitle2() As String
            Get
                Return ResourceManager.GetString("msgBoxTitle2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Info.
        '''</summary>
        Friend Shared ReadOnly Property msgBoxTitle3() As String
            Get
                Return ResourceManager.GetString("msgBoxTitle3", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
