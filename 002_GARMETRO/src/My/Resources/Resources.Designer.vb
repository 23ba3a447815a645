Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  文字列をローカライズするための、厳密に型指定されたリソース クラスなどです。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Public Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("GARMETRO.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  厳密に型指定されたこのリソース クラスを使用して、すべての検索リソースに対し、
        '''  現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public ReadOnly Property _Stop() As String
            Get
                Return ResourceManager.GetString("Stop", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property About() As String
            Get
                Return ResourceManager.GetString("About", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Activate() As String
            Get
                Return ResourceManager.GetString("Activate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ActivateCompleted() As String
            Get
                Return ResourceManager.GetString("ActivateCompleted", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ActivatedKey() As String
            Get
                Return ResourceManager.GetString("ActivatedKey", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ActivatedKeys() As String
            Get
                Return ResourceManager.GetString("ActivatedKeys", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ActualSize() As String
            Get
                Return ResourceManager.GetString("ActualSize", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddBarChart() As String
            Get
                Return ResourceManager.GetString("AddBarChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddCameraView() As String
            Get
                Return ResourceManager.GetString("AddCameraView", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddChart() As String
            Get
                Return ResourceManager.GetString("AddChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddCircle() As String
            Get
                Return ResourceManager.GetString("AddCircle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddColumnChart() As String
            Get
                Return ResourceManager.GetString("AddColumnChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddContents() As String
            Get
                Return ResourceManager.GetString("AddContents", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddDatagrid() As String
            Get
                Return ResourceManager.GetString("AddDatagrid", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddImage() As String
            Get
                Return ResourceManager.GetString("AddImage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddItem() As String
            Get
                Return ResourceManager.GetString("AddItem", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddLineChart() As String
            Get
                Return ResourceManager.GetString("AddLineChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddLinkButton() As String
            Get
                Return ResourceManager.GetString("AddLinkButton", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddListItem() As String
            Get
                Return ResourceManager.GetString("AddListItem", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddParts() As String
            Get
                Return ResourceManager.GetString("AddParts", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddPieChart() As String
            Get
                Return ResourceManager.GetString("AddPieChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddProgressBar() As String
            Get
                Return ResourceManager.GetString("AddProgressBar", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddRectangle() As String
            Get
                Return ResourceManager.GetString("AddRectangle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddSelfMadeParts() As String
            Get
                Return ResourceManager.GetString("AddSelfMadeParts", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddStackedBarChart() As String
            Get
                Return ResourceManager.GetString("AddStackedBarChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddStackedColumnChart() As String
            Get
                Return ResourceManager.GetString("AddStackedColumnChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddText() As String
            Get
                Return ResourceManager.GetString("AddText", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddTimelineChart() As String
            Get
                Return ResourceManager.GetString("AddTimelineChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AddView() As String
            Get
                Return ResourceManager.GetString("AddView", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Angle() As String
            Get
                Return ResourceManager.GetString("Angle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Appearance() As String
            Get
                Return ResourceManager.GetString("Appearance", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AudioSetting() As String
            Get
                Return ResourceManager.GetString("AudioSetting", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AutoMode() As String
            Get
                Return ResourceManager.GetString("AutoMode", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AutoPosition() As String
            Get
                Return ResourceManager.GetString("AutoPosition", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AutoScroll() As String
            Get
                Return ResourceManager.GetString("AutoScroll", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AutoScrollRowSkipCount() As String
            Get
                Return ResourceManager.GetString("AutoScrollRowSkipCount", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AutoScrollUpdateInterval() As String
            Get
                Return ResourceManager.GetString("AutoScrollUpdateInterval", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AutoView() As String
            Get
                Return ResourceManager.GetString("AutoView", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AutoViewConfigList() As String
            Get
                Return ResourceManager.GetString("AutoViewConfigList", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AutoViewEdit() As String
            Get
                Return ResourceManager.GetString("AutoViewEdit", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AutoViewImage() As String
            Get
                Return ResourceManager.GetString("AutoViewImage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AutoViewList() As String
            Get
                Return ResourceManager.GetString("AutoViewList", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AutoViewSelect() As String
            Get
                Return ResourceManager.GetString("AutoViewSelect", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property AxisSetting() As String
            Get
                Return ResourceManager.GetString("AxisSetting", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property BarChart() As String
            Get
                Return ResourceManager.GetString("BarChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property BlinkAnimation() As String
            Get
                Return ResourceManager.GetString("BlinkAnimation", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CameraView() As String
            Get
                Return ResourceManager.GetString("CameraView", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ChangeItem() As String
            Get
                Return ResourceManager.GetString("ChangeItem", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ChartMaximum() As String
            Get
                Return ResourceManager.GetString("ChartMaximum", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ChartMaximum2() As String
            Get
                Return ResourceManager.GetString("ChartMaximum2", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ChartMinimum() As String
            Get
                Return ResourceManager.GetString("ChartMinimum", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ChartMinimum2() As String
            Get
                Return ResourceManager.GetString("ChartMinimum2", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ChartType2() As String
            Get
                Return ResourceManager.GetString("ChartType2", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ChooseImage() As String
            Get
                Return ResourceManager.GetString("ChooseImage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Circle() As String
            Get
                Return ResourceManager.GetString("Circle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Close() As String
            Get
                Return ResourceManager.GetString("Close", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Color() As String
            Get
                Return ResourceManager.GetString("Color", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ColumnChart() As String
            Get
                Return ResourceManager.GetString("ColumnChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ColumnSetting() As String
            Get
                Return ResourceManager.GetString("ColumnSetting", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ColumnsMapping() As String
            Get
                Return ResourceManager.GetString("ColumnsMapping", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Comparison() As String
            Get
                Return ResourceManager.GetString("Comparison", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ConditionContent() As String
            Get
                Return ResourceManager.GetString("ConditionContent", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ConditionContentForAutoPosition() As String
            Get
                Return ResourceManager.GetString("ConditionContentForAutoPosition", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ConditionDescription() As String
            Get
                Return ResourceManager.GetString("ConditionDescription", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Conditions() As String
            Get
                Return ResourceManager.GetString("Conditions", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ConditionSetting() As String
            Get
                Return ResourceManager.GetString("ConditionSetting", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ConditionValue() As String
            Get
                Return ResourceManager.GetString("ConditionValue", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ConfirmCreateShortcut() As String
            Get
                Return ResourceManager.GetString("ConfirmCreateShortcut", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ConfirmDelete() As String
            Get
                Return ResourceManager.GetString("ConfirmDelete", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ConfirmDialogTitle() As String
            Get
                Return ResourceManager.GetString("ConfirmDialogTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ConfirmEditCancel() As String
            Get
                Return ResourceManager.GetString("ConfirmEditCancel", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ConfirmWarningSQL() As String
            Get
                Return ResourceManager.GetString("ConfirmWarningSQL", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Contents() As String
            Get
                Return ResourceManager.GetString("Contents", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ContentsCopy() As String
            Get
                Return ResourceManager.GetString("ContentsCopy", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ContinuePending() As String
            Get
                Return ResourceManager.GetString("ContinuePending", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Copy() As String
            Get
                Return ResourceManager.GetString("Copy", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Copylight() As String
            Get
                Return ResourceManager.GetString("Copylight", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CopyParts() As String
            Get
                Return ResourceManager.GetString("CopyParts", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CopyView() As String
            Get
                Return ResourceManager.GetString("CopyView", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Create() As String
            Get
                Return ResourceManager.GetString("Create", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CreateShortcut() As String
            Get
                Return ResourceManager.GetString("CreateShortcut", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CreateShortcutCompleted() As String
            Get
                Return ResourceManager.GetString("CreateShortcutCompleted", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Datagrid() As String
            Get
                Return ResourceManager.GetString("Datagrid", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DataGridHeadBackgroundColor() As String
            Get
                Return ResourceManager.GetString("DataGridHeadBackgroundColor", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DataGridRowColor() As String
            Get
                Return ResourceManager.GetString("DataGridRowColor", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DatastoreList() As String
            Get
                Return ResourceManager.GetString("DatastoreList", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Deactivate() As String
            Get
                Return ResourceManager.GetString("Deactivate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DefaultValue() As String
            Get
                Return ResourceManager.GetString("DefaultValue", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Delete() As String
            Get
                Return ResourceManager.GetString("Delete", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DeleteAutoView() As String
            Get
                Return ResourceManager.GetString("DeleteAutoView", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DeleteContents() As String
            Get
                Return ResourceManager.GetString("DeleteContents", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DeleteParts() As String
            Get
                Return ResourceManager.GetString("DeleteParts", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DeleteResource() As String
            Get
                Return ResourceManager.GetString("DeleteResource", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DeleteView() As String
            Get
                Return ResourceManager.GetString("DeleteView", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Delimiter() As String
            Get
                Return ResourceManager.GetString("Delimiter", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DeviceName() As String
            Get
                Return ResourceManager.GetString("DeviceName", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DisplayFormat() As String
            Get
                Return ResourceManager.GetString("DisplayFormat", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DisplayOrderChange() As String
            Get
                Return ResourceManager.GetString("DisplayOrderChange", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DisplaySelect() As String
            Get
                Return ResourceManager.GetString("DisplaySelect", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DisplaySelectMassage() As String
            Get
                Return ResourceManager.GetString("DisplaySelectMassage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DisplayView() As String
            Get
                Return ResourceManager.GetString("DisplayView", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property DownArrow() As String
            Get
                Return ResourceManager.GetString("DownArrow", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Edit() As String
            Get
                Return ResourceManager.GetString("Edit", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property EndTime() As String
            Get
                Return ResourceManager.GetString("EndTime", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property EndTimeOfChart() As String
            Get
                Return ResourceManager.GetString("EndTimeOfChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property EndTimeOfElement() As String
            Get
                Return ResourceManager.GetString("EndTimeOfElement", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorCreateShortcut() As String
            Get
                Return ResourceManager.GetString("ErrorCreateShortcut", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorDialogTitle() As String
            Get
                Return ResourceManager.GetString("ErrorDialogTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Exception() As String
            Get
                Return ResourceManager.GetString("Exception", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Export() As String
            Get
                Return ResourceManager.GetString("Export", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ExportCompleted() As String
            Get
                Return ResourceManager.GetString("ExportCompleted", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property File() As String
            Get
                Return ResourceManager.GetString("File", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FileColumnEnclose() As String
            Get
                Return ResourceManager.GetString("FileColumnEnclose", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FileDelimiterType() As String
            Get
                Return ResourceManager.GetString("FileDelimiterType", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FileImage() As String
            Get
                Return ResourceManager.GetString("FileImage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FileResourceReadError() As String
            Get
                Return ResourceManager.GetString("FileResourceReadError", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Fill() As String
            Get
                Return ResourceManager.GetString("Fill", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FontColor() As String
            Get
                Return ResourceManager.GetString("FontColor", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FontFamily() As String
            Get
                Return ResourceManager.GetString("FontFamily", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FontSize() As String
            Get
                Return ResourceManager.GetString("FontSize", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FontSizeLarge() As String
            Get
                Return ResourceManager.GetString("FontSizeLarge", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FontSizeSmall() As String
            Get
                Return ResourceManager.GetString("FontSizeSmall", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FontStyle() As String
            Get
                Return ResourceManager.GetString("FontStyle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FontWeight() As String
            Get
                Return ResourceManager.GetString("FontWeight", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Foreground() As String
            Get
                Return ResourceManager.GetString("Foreground", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property GridLineColor() As String
            Get
                Return ResourceManager.GetString("GridLineColor", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property HeaderName() As String
            Get
                Return ResourceManager.GetString("HeaderName", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Height() As String
            Get
                Return ResourceManager.GetString("Height", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Help() As String
            Get
                Return ResourceManager.GetString("Help", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Home() As String
            Get
                Return ResourceManager.GetString("Home", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IB_Pump() As String
            Get
                Return ResourceManager.GetString("IB_Pump", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IB_PUMPImage() As String
            Get
                Return ResourceManager.GetString("IB_PUMPImage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IB_PUMPResourceReadError() As String
            Get
                Return ResourceManager.GetString("IB_PUMPResourceReadError", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Image() As String
            Get
                Return ResourceManager.GetString("Image", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ImageFileFilter() As String
            Get
                Return ResourceManager.GetString("ImageFileFilter", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Import() As String
            Get
                Return ResourceManager.GetString("Import", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ImportCompleted() As String
            Get
                Return ResourceManager.GetString("ImportCompleted", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ImportExport() As String
            Get
                Return ResourceManager.GetString("ImportExport", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Importing() As String
            Get
                Return ResourceManager.GetString("Importing", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ImportItemSelect() As String
            Get
                Return ResourceManager.GetString("ImportItemSelect", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Information() As String
            Get
                Return ResourceManager.GetString("Information", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Install() As String
            Get
                Return ResourceManager.GetString("Install", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property InstallCompleted() As String
            Get
                Return ResourceManager.GetString("InstallCompleted", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property InstallFailure() As String
            Get
                Return ResourceManager.GetString("InstallFailure", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property InstanceCheckMessage() As String
            Get
                Return ResourceManager.GetString("InstanceCheckMessage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IsCycleDisplay() As String
            Get
                Return ResourceManager.GetString("IsCycleDisplay", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IsDisplayCameraControlPanel() As String
            Get
                Return ResourceManager.GetString("IsDisplayCameraControlPanel", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IsDisplayLegend() As String
            Get
                Return ResourceManager.GetString("IsDisplayLegend", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IsNetworkCamera() As String
            Get
                Return ResourceManager.GetString("IsNetworkCamera", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IsTickLabelAutoSkip() As String
            Get
                Return ResourceManager.GetString("IsTickLabelAutoSkip", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IsVisibleHeader() As String
            Get
                Return ResourceManager.GetString("IsVisibleHeader", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IsVisibleValueAxisLabelTicks() As String
            Get
                Return ResourceManager.GetString("IsVisibleValueAxisLabelTicks", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IsVisibleValueLabel() As String
            Get
                Return ResourceManager.GetString("IsVisibleValueLabel", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Label() As String
            Get
                Return ResourceManager.GetString("Label", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Language() As String
            Get
                Return ResourceManager.GetString("Language", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LanguageList() As String
            Get
                Return ResourceManager.GetString("LanguageList", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Left() As String
            Get
                Return ResourceManager.GetString("Left", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LegendFontSize() As String
            Get
                Return ResourceManager.GetString("LegendFontSize", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LineChart() As String
            Get
                Return ResourceManager.GetString("LineChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property LinkButton() As String
            Get
                Return ResourceManager.GetString("LinkButton", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MappingDescription() As String
            Get
                Return ResourceManager.GetString("MappingDescription", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Maximized() As String
            Get
                Return ResourceManager.GetString("Maximized", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MaximumValue() As String
            Get
                Return ResourceManager.GetString("MaximumValue", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Memo() As String
            Get
                Return ResourceManager.GetString("Memo", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MessageIsDisplayMenu() As String
            Get
                Return ResourceManager.GetString("MessageIsDisplayMenu", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Minimized() As String
            Get
                Return ResourceManager.GetString("Minimized", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MinimumValue() As String
            Get
                Return ResourceManager.GetString("MinimumValue", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MoveAnimation() As String
            Get
                Return ResourceManager.GetString("MoveAnimation", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Name() As String
            Get
                Return ResourceManager.GetString("Name", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NetworkCameraPassword() As String
            Get
                Return ResourceManager.GetString("NetworkCameraPassword", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NetworkCameraUrl() As String
            Get
                Return ResourceManager.GetString("NetworkCameraUrl", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NetworkCameraUser() As String
            Get
                Return ResourceManager.GetString("NetworkCameraUser", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NewColumn() As String
            Get
                Return ResourceManager.GetString("NewColumn", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NewMemo() As String
            Get
                Return ResourceManager.GetString("NewMemo", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NewTitle() As String
            Get
                Return ResourceManager.GetString("NewTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NextView() As String
            Get
                Return ResourceManager.GetString("NextView", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property None() As String
            Get
                Return ResourceManager.GetString("None", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NotActivated() As String
            Get
                Return ResourceManager.GetString("NotActivated", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NotAutoViewError() As String
            Get
                Return ResourceManager.GetString("NotAutoViewError", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NotConnectedServer() As String
            Get
                Return ResourceManager.GetString("NotConnectedServer", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NotFoundInstaller() As String
            Get
                Return ResourceManager.GetString("NotFoundInstaller", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NotFoundKey() As String
            Get
                Return ResourceManager.GetString("NotFoundKey", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Notice() As String
            Get
                Return ResourceManager.GetString("Notice", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NotInstalled() As String
            Get
                Return ResourceManager.GetString("NotInstalled", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NotViewError() As String
            Get
                Return ResourceManager.GetString("NotViewError", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Numeric() As String
            Get
                Return ResourceManager.GetString("Numeric", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NumericInUnitsOfMillions() As String
            Get
                Return ResourceManager.GetString("NumericInUnitsOfMillions", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NumericInUnitsOfThounsands() As String
            Get
                Return ResourceManager.GetString("NumericInUnitsOfThounsands", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ODBC() As String
            Get
                Return ResourceManager.GetString("ODBC", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ODBCImage() As String
            Get
                Return ResourceManager.GetString("ODBCImage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ODBCResourceReadError() As String
            Get
                Return ResourceManager.GetString("ODBCResourceReadError", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Offset() As String
            Get
                Return ResourceManager.GetString("Offset", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property OffsetTime() As String
            Get
                Return ResourceManager.GetString("OffsetTime", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property OK() As String
            Get
                Return ResourceManager.GetString("OK", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property OldColumn() As String
            Get
                Return ResourceManager.GetString("OldColumn", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Opacity() As String
            Get
                Return ResourceManager.GetString("Opacity", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Open() As String
            Get
                Return ResourceManager.GetString("Open", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property OpenLinkInNewWindow() As String
            Get
                Return ResourceManager.GetString("OpenLinkInNewWindow", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Order() As String
            Get
                Return ResourceManager.GetString("Order", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property OutputPath() As String
            Get
                Return ResourceManager.GetString("OutputPath", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property OutputSetting() As String
            Get
                Return ResourceManager.GetString("OutputSetting", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Parameter() As String
            Get
                Return ResourceManager.GetString("Parameter", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Parts() As String
            Get
                Return ResourceManager.GetString("Parts", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PartsContents() As String
            Get
                Return ResourceManager.GetString("PartsContents", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PartsCopy() As String
            Get
                Return ResourceManager.GetString("PartsCopy", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PartsEdit() As String
            Get
                Return ResourceManager.GetString("PartsEdit", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PartsInfoEdit() As String
            Get
                Return ResourceManager.GetString("PartsInfoEdit", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PartsItems() As String
            Get
                Return ResourceManager.GetString("PartsItems", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PartsList() As String
            Get
                Return ResourceManager.GetString("PartsList", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PartsSelect() As String
            Get
                Return ResourceManager.GetString("PartsSelect", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Path() As String
            Get
                Return ResourceManager.GetString("Path", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Paused() As String
            Get
                Return ResourceManager.GetString("Paused", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PausePending() As String
            Get
                Return ResourceManager.GetString("PausePending", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PieChart() As String
            Get
                Return ResourceManager.GetString("PieChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PlayMode() As String
            Get
                Return ResourceManager.GetString("PlayMode", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PlayTime() As String
            Get
                Return ResourceManager.GetString("PlayTime", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PositionSetting() As String
            Get
                Return ResourceManager.GetString("PositionSetting", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PresentValue() As String
            Get
                Return ResourceManager.GetString("PresentValue", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ProductKey() As String
            Get
                Return ResourceManager.GetString("ProductKey", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ProductRestart() As String
            Get
                Return ResourceManager.GetString("ProductRestart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ProgressBar() As String
            Get
                Return ResourceManager.GetString("ProgressBar", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Radius() As String
            Get
                Return ResourceManager.GetString("Radius", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Read() As String
            Get
                Return ResourceManager.GetString("Read", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Rectangle() As String
            Get
                Return ResourceManager.GetString("Rectangle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Redo() As String
            Get
                Return ResourceManager.GetString("Redo", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property RefreshData() As String
            Get
                Return ResourceManager.GetString("RefreshData", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property RepeatCount() As String
            Get
                Return ResourceManager.GetString("RepeatCount", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Resource() As String
            Get
                Return ResourceManager.GetString("Resource", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ResourceColumnInfo() As String
            Get
                Return ResourceManager.GetString("ResourceColumnInfo", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ResourceColumnKey() As String
            Get
                Return ResourceManager.GetString("ResourceColumnKey", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ResourceColumnName() As String
            Get
                Return ResourceManager.GetString("ResourceColumnName", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ResourceColumnSampleData() As String
            Get
                Return ResourceManager.GetString("ResourceColumnSampleData", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ResourceDataStoreType() As String
            Get
                Return ResourceManager.GetString("ResourceDataStoreType", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ResourceEdit() As String
            Get
                Return ResourceManager.GetString("ResourceEdit", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ResourceFilePath() As String
            Get
                Return ResourceManager.GetString("ResourceFilePath", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ResourceGetSQL() As String
            Get
                Return ResourceManager.GetString("ResourceGetSQL", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ResourceInfo() As String
            Get
                Return ResourceManager.GetString("ResourceInfo", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ResourceList() As String
            Get
                Return ResourceManager.GetString("ResourceList", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ResourceODBCConnection() As String
            Get
                Return ResourceManager.GetString("ResourceODBCConnection", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Restart() As String
            Get
                Return ResourceManager.GetString("Restart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ReturnToTheOriginal() As String
            Get
                Return ResourceManager.GetString("ReturnToTheOriginal", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ReturnWindow() As String
            Get
                Return ResourceManager.GetString("ReturnWindow", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property RotateAnimation() As String
            Get
                Return ResourceManager.GetString("RotateAnimation", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Running() As String
            Get
                Return ResourceManager.GetString("Running", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Save() As String
            Get
                Return ResourceManager.GetString("Save", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SelectChangeSettingColumnMessage() As String
            Get
                Return ResourceManager.GetString("SelectChangeSettingColumnMessage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SelectContents() As String
            Get
                Return ResourceManager.GetString("SelectContents", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SelectFile() As String
            Get
                Return ResourceManager.GetString("SelectFile", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SelectItem() As String
            Get
                Return ResourceManager.GetString("SelectItem", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SelectOutputPath() As String
            Get
                Return ResourceManager.GetString("SelectOutputPath", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SelectParts() As String
            Get
                Return ResourceManager.GetString("SelectParts", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Series1Color() As String
            Get
                Return ResourceManager.GetString("Series1Color", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Series2Color() As String
            Get
                Return ResourceManager.GetString("Series2Color", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Service() As String
            Get
                Return ResourceManager.GetString("Service", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ServiceState() As String
            Get
                Return ResourceManager.GetString("ServiceState", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingColumn() As String
            Get
                Return ResourceManager.GetString("SettingColumn", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingFileFilter() As String
            Get
                Return ResourceManager.GetString("SettingFileFilter", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingOfColumn() As String
            Get
                Return ResourceManager.GetString("SettingOfColumn", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingParameter() As String
            Get
                Return ResourceManager.GetString("SettingParameter", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingParameterDescription() As String
            Get
                Return ResourceManager.GetString("SettingParameterDescription", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Settings() As String
            Get
                Return ResourceManager.GetString("Settings", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SettingValue() As String
            Get
                Return ResourceManager.GetString("SettingValue", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ShortcutFilter() As String
            Get
                Return ResourceManager.GetString("ShortcutFilter", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Size() As String
            Get
                Return ResourceManager.GetString("Size", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Software() As String
            Get
                Return ResourceManager.GetString("Software", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Sort() As String
            Get
                Return ResourceManager.GetString("Sort", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SoundSettingDescription() As String
            Get
                Return ResourceManager.GetString("SoundSettingDescription", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property StackedBarChart() As String
            Get
                Return ResourceManager.GetString("StackedBarChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property StackedColumnChart() As String
            Get
                Return ResourceManager.GetString("StackedColumnChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Start() As String
            Get
                Return ResourceManager.GetString("Start", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property StartPending() As String
            Get
                Return ResourceManager.GetString("StartPending", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property StartTime() As String
            Get
                Return ResourceManager.GetString("StartTime", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property StartTimeOfChart() As String
            Get
                Return ResourceManager.GetString("StartTimeOfChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property StartTimeOfElement() As String
            Get
                Return ResourceManager.GetString("StartTimeOfElement", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Stopped() As String
            Get
                Return ResourceManager.GetString("Stopped", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property StopPending() As String
            Get
                Return ResourceManager.GetString("StopPending", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Stretch() As String
            Get
                Return ResourceManager.GetString("Stretch", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Stroke() As String
            Get
                Return ResourceManager.GetString("Stroke", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property StrokeThickness() As String
            Get
                Return ResourceManager.GetString("StrokeThickness", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TableDefinition() As String
            Get
                Return ResourceManager.GetString("TableDefinition", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TableList() As String
            Get
                Return ResourceManager.GetString("TableList", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Text() As String
            Get
                Return ResourceManager.GetString("Text", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TextAlignment() As String
            Get
                Return ResourceManager.GetString("TextAlignment", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TextFileFilter() As String
            Get
                Return ResourceManager.GetString("TextFileFilter", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TextWrap() As String
            Get
                Return ResourceManager.GetString("TextWrap", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Theme() As String
            Get
                Return ResourceManager.GetString("Theme", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ThemeDark() As String
            Get
                Return ResourceManager.GetString("ThemeDark", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ThemeLight() As String
            Get
                Return ResourceManager.GetString("ThemeLight", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Thumbnail() As String
            Get
                Return ResourceManager.GetString("Thumbnail", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TimelineChart() As String
            Get
                Return ResourceManager.GetString("TimelineChart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Title() As String
            Get
                Return ResourceManager.GetString("Title", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TooltipFontSize() As String
            Get
                Return ResourceManager.GetString("TooltipFontSize", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Top() As String
            Get
                Return ResourceManager.GetString("Top", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Trial() As String
            Get
                Return ResourceManager.GetString("Trial", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TrialAutoDisplayMessage() As String
            Get
                Return ResourceManager.GetString("TrialAutoDisplayMessage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TrialLimitOverMessage() As String
            Get
                Return ResourceManager.GetString("TrialLimitOverMessage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TrialLimitOverTitle() As String
            Get
                Return ResourceManager.GetString("TrialLimitOverTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TrialMessage() As String
            Get
                Return ResourceManager.GetString("TrialMessage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TrialRestart() As String
            Get
                Return ResourceManager.GetString("TrialRestart", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Undo() As String
            Get
                Return ResourceManager.GetString("Undo", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property UnhandledExceptionMessage() As String
            Get
                Return ResourceManager.GetString("UnhandledExceptionMessage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property UniformSize() As String
            Get
                Return ResourceManager.GetString("UniformSize", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Unset() As String
            Get
                Return ResourceManager.GetString("Unset", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property UpArrow() As String
            Get
                Return ResourceManager.GetString("UpArrow", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Update() As String
            Get
                Return ResourceManager.GetString("Update", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property VerticalAlignment() As String
            Get
                Return ResourceManager.GetString("VerticalAlignment", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property View() As String
            Get
                Return ResourceManager.GetString("View", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ViewEdit() As String
            Get
                Return ResourceManager.GetString("ViewEdit", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ViewList() As String
            Get
                Return ResourceManager.GetString("ViewList", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ViewLocalService() As String
            Get
                Return ResourceManager.GetString("ViewLocalService", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ViewRefreshCycle() As String
            Get
                Return ResourceManager.GetString("ViewRefreshCycle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ViewSelect() As String
            Get
                Return ResourceManager.GetString("ViewSelect", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Visibility() As String
            Get
                Return ResourceManager.GetString("Visibility", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property WarningDialogTitle() As String
            Get
                Return ResourceManager.GetString("WarningDialogTitle", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property WebOutput() As String
            Get
                Return ResourceManager.GetString("WebOutput", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Width() As String
            Get
                Return ResourceManager.GetString("Width", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property X() As String
            Get
                Return ResourceManager.GetString("X", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Y() As String
            Get
                Return ResourceManager.GetString("Y", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Y2() As String
            Get
                Return ResourceManager.GetString("Y2", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ZIndex() As String
            Get
                Return ResourceManager.GetString("ZIndex", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ColumnName() As String
            Get
                Return ResourceManager.GetString("ColumnName", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Key() As String
            Get
                Return ResourceManager.GetString("Key", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property SampleData() As String
            Get
                Return ResourceManager.GetString("SampleData", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Setting() As String
            Get
                Return ResourceManager.GetString("Setting", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
