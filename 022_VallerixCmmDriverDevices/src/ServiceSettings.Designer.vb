Option Strict On
Option Explicit On



Friend NotInheritable Class ServiceSettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As ServiceSettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New ServiceSettings()),ServiceSettings)
    
    Public Shared ReadOnly Property [Default]() As ServiceSettings
        Get
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-8""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" & _
        "<!--000--><string>No-Error</string><!--001--><string>Operator-Stop</string><!--002--><string>Probe collision</string>" & _
        "<!--003--><string>No-Probe-Hit</string><!--004--><string>Emergency stop terminal</string><!--005--><string>Emergency stop endswitch</string>" & _
        "<!--006--><string>Timeout M949-Command</string><!--007--><string>Axis following error</string><!--008--><string>Machine Hardware Limit</string>" & _
        "<!--009--><string>Machine Software Limit</string><!--010--><string>Probe open</string><!--011--><string>reserved number</string>" & _
        "<!--012--><string>Error EXE-Fail</string><!--013--><string>Error +24 Power supply (&lt;19V,&gt;31V)</string><!--014--><string>Error Power Relais contact</string>" & _
        "<!--015--><string>PICS-Error</string><!--016--><string>No-Air</string><!--017--><string>Too long move Z-axis in emergency mode</string>" & _
        "<!--018--><string>reserved number</string><!--019--><string>PHS Overtorque</string><!--020--><string>reserved number</string>" & _
        "<!--021--><string>Analog Probe: deflection error</string><!--022--><string>PHS Software Limit</string><!--023--><string>PHS Home Error/Move Timeout</string>" & _
        "<!--024--><string>Analog Probe: no valid probe point</string><!--025--><string>Scannen: lost contact</string><!--026--><string>Analog Probe: not initialized</string>" & _
        "<!--027--><string>reserved number</string><!--028--><string>reserved number</string><!--029--><string>PHS not enabled</string>" & _
        "<!--030--><string>Runtime Error</string><!--031--><string>Real time re-entry Error</string><!--032--><string>Error startup controller</string>" & _
        "<!--033--><string>Wrong Mode controller at M949-Command</string><!--034--><string>False M949-Command</string><!--035--><string>Error Power supply Multiwire 12V / 5V</string>" & _
        "<!--036--><string></string><!--037--><string></string>" & _
        "<!--038--><string>Error Joystick deflection out of range (Offset &lt;50 oder &gt;200)</string><!--039--><string>Error in clamping/ unclamping rotary table</string>" & _
        "<!--040--><string>Error Probe change, no second probe defined</string><!--041--><string>Basic Controller software limits to big</string>" & _
        "<!--042--><string></string><!--043--><string></string><!--044--><string></string>" & _
        "<!--045--><string>Error Joystick Bluetooth, no Offset values</string><!--046--><string></string><!--047--><string>Error CNC-Mode change</string>" & _
        "<!--048--><string></string><!--049--><string>Error CNC-Mode change</string><!--050--><string></string><!--051--><string>reserved number</string>" & _
        "<!--052--><string>SP80 / UI80 Error</string><!--053--><string>Multiwire Overrange</string><!--054--><string>PHS initialize Timeout</string>" & _
        "<!--055--><string>PHS communication error</string><!--056--><string>reserved number</string><!--057--><string>Twin drive, deviation axis position</string>" & _
        "<!--058--><string>Error Home double drive axis</string><!--059--><string>Homing was not finished when changing mode</string><!--060--><string></string>" & _
        "<!--061--><string>Robot inside measuring region, axes stopped</string><!--062--><string>Timeout enable drive / abort move</string>" & _
        "<!--063--><string>Error IO-SPI Counter OPTION-Board</string><!--064--><string>Over temperature drive BASIC-Board</string>" & _
        "<!--065--><string>Error +5.2V Power supply (&lt;4.8,&gt;5.8V)</string><!--066--><string>Error +/-15V Power supply (&lt;14.5, &gt;15.5)</string>" & _
        "<!--067--><string>Error drive DC-Power (&lt;40,&gt;150V)</string><!--068--><string>Error external emergency stop</string>" & _
        "<!--069--><string>Error emergency stop circuit, power sens line (EMERG+)</string><!--070--><string>Error emergency stop relais, plausibility check</string>" & _
        "<!--071--><string>Over temperature drive PRO-Board</string><!--072--><string>Error temperatur sensor BASIC-Board</string><!--073--><string>Error temperatur sensor PRO-Board</string>" & _
        "<!--074--><string></string><!--075--><string></string>" & _
        "<!--076--><string>Error SPI-Counter 2-Axis / Vision Board</string><!--077--><string>Error Scanning probe still deflected</string>" & _
        "<!--078--><string>Error external emergency stop channel 2</string><!--079--><string>Error hand terminal emergency stop channel 2</string>" & _
        "<!--080--><string>Tacho voltage overload</string><!--081--><string>Amplifier-Fault over current (HW)</string><!--082--><string>Amplifier-Fault over voltage (HW)</string>" & _
        "<!--083--><string>Amplifier over current (SW)</string>" & _
        "<!--084--><string></string><!--085--><string></string><!--086--><string></string><!--087--><string></string><!--088--><string></string><!--089--><string></string>" & _
        "<!--090--><string>Grease Control: System Error</string><!--091--><string>Grease Control: Reservoir empty</string><!--092--><string>Grease Control: System not present</string>" & _
        "<!--093--><string></string><!--094--><string></string><!--095--><string></string><!--096--><string></string><!--097--><string></string><!--098--><string></string>" & _
        "<!--099--><string>PHS Head Emergency switch</string><!--100--><string>Error Driver Logic</string><!--101--><string>PHS Following error</string>" & _
        "<!--102--><string>PHS Axis D/E 24V Fail</string><!--103--><string>Negative Move typ</string><!--104--><string>Missing Sync</string>" & _
        "<!--105--><string>False parameter Polygon Scan</string><!--106--><string>Error controller, Checksum Error: General, Firmware, DPRAM, EAROM</string>" & _
        "<!--107--><string>Error controller, running PC counter stopped</string><!--108--><string>Zero-deflection, no probe point at end of backmove</string>" & _
        "<!--109--><string>Stationary check axis</string><!--110--><string>PHS ArmFail, Arm Present and ArmLocked-Sensors do not agree</string>" & _
        "<!--111--><string>Buffer Error, Buffer Error DPRAM Enabled and Move Write at same time</string><!--112--><string>Milling-Mode ready input not set</string>" & _
        "<!--113--><string>Error over temperatur PHS</string><!--114--><string>Power save function</string><!--115--><string>Protected controller</string>" & _
        "<!--116--><string>External Amplifier-Fault (HW optionboard)</string><!--117--><string>CMM z-axisprotection +Limit4</string>" & _
        "<!--118--><string>Over current during acceleration</string><!--119--><string>Over current during zero velocity</string>" & _
        "<!--120--><string>Over current during constant movement</string><!--121--><string>Encoder/Tacho check not synchronous</string>" & _
        "<!--122--><string>Error Controller Lock</string><!--123--><string>SP80 Stylusholder removed</string><!--124--><string>Spindle actual rotationspeed under limit</string>" & _
        "<!--125--><string>Integration Limit exeeded</string>" & _
        "<!--126--><string></string><!--127--><string></string><!--128--><string></string><!--129--><string></string>" & _
        "<!--130--><string>EAGLE SmartPad: Watchdog</string><!--131--><string>EAGLE SmartPad: Counter1 Timeout</string><!--132--><string>EAGLE SmartPad: Over-Temperature</string>" & _
        "<!--133--><string>EAGLE SmartPad: Acceleration Sensor</string><!--134--><string>EAGLE SmartPad: Wifi Signal low</string><!--135--><string>EAGLE SmartPad: Battery low</string>" & _
        "<!--136--><string>EAGLE SmartPad: Encryption Error (receive)</string><!--137--><string>EAGLE SmartPad: E-Stop pressed</string>" & _
        "<!--138--><string></string><!--139--><string></string>" & _
        "<!--140--><string>Air valve set wrong</string><!--141--><string>Circle Move: Points not in same planes</string><!--142--><string>Circle Move: wrong radius</string>" & _
        "<!--143--><string>not all axis enabled</string><!--144--><string>Error Dual Arm CMM</string><!--145--><string>Phasing Search Error</string>" & _
        "<!--146--><string></string><!--147--><string></string><!--148--><string></string><!--149--><string></string>" & _
        "<!--150--><string></string><!--151--><string></string><!--152--><string></string><!--153--><string></string><!--154--><string></string>" & _
        "<!--155--><string></string><!--156--><string></string><!--157--><string></string><!--158--><string></string><!--159--><string></string>" & _
        "<!--160--><string></string><!--161--><string></string><!--162--><string></string><!--163--><string></string><!--164--><string></string>" & _
        "<!--165--><string></string><!--166--><string></string><!--167--><string></string><!--168--><string></string><!--169--><string></string>" & _
        "<!--170--><string></string><!--171--><string></string><!--172--><string></string><!--173--><string></string><!--174--><string></string>" & _
        "<!--175--><string></string><!--176--><string></string><!--177--><string></string><!--178--><string></string><!--179--><string></string>" & _
        "<!--180--><string></string><!--181--><string></string><!--182--><string></string><!--183--><string></string><!--184--><string></string>" & _
        "<!--185--><string></string><!--186--><string></string><!--187--><string></string><!--188--><string></string><!--189--><string></string>" & _
        "<!--190--><string></string><!--191--><string></string><!--192--><string></string><!--193--><string></string><!--194--><string></string>" & _
        "<!--195--><string></string><!--196--><string></string><!--197--><string></string><!--198--><string></string><!--199--><string></string>" & _
        "<!--200--><string>Encoder counting error (FPGA)</string><!--201--><string>Error +12V Power supply (&lt;12.5, &gt;12.5)</string>" & _
        "<!--202--><string>Error external emergency stop channel 2</string><!--203--><string>Error safety enable</string><!--204--><string>Error safety PWM gate power</string>" & _
        "<!--205--><string>Error safety PWM gate LS</string><!--206--><string>Error safety PWM gate HS</string><!--207--><string>Error safety I2C bus</string>" & _
        "<!--208--><string>Error safety Eagle Smart Pad</string><!--209--><string>Error safety Firmware</string><!--210--><string>No system clocks found</string>" & _
        "<!--211--><string>Power-up/reset load fault</string><!--212--><string>Watchdog timer fault</string>" & _
        "<!--213--><string></string><!--214--><string></string>" & _
        "<!--215--><string></string><!--216--><string></string><!--217--><string></string><!--218--><string></string><!--219--><string></string>" & _
        "<!--220--><string></string><!--221--><string></string><!--222--><string></string><!--223--><string></string><!--224--><string></string>" & _
        "<!--225--><string></string><!--226--><string></string><!--227--><string></string><!--228--><string></string><!--229--><string></string>" & _
        "<!--230--><string></string><!--231--><string></string><!--232--><string></string><!--233--><string></string><!--234--><string></string>" & _
        "<!--235--><string></string><!--236--><string></string><!--237--><string></string><!--238--><string></string><!--239--><string></string>" & _
        "<!--240--><string></string><!--241--><string></string><!--242--><string></string><!--243--><string></string><!--244--><string></string>" & _
        "<!--245--><string></string><!--246--><string></string><!--247--><string></string><!--248--><string></string><!--249--><string></string>" & _
        "</ArrayOfString>")>  _
    Public ReadOnly Property ErrorNames_r6_marvin() As Global.System.Collections.Specialized.StringCollection
        Get
            Return CType(Me("ErrorNames_r6_marvin"),Global.System.Collections.Specialized.StringCollection)
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-8""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" & _
        "<!--000--><string>No-Error</string><!--001--><string>Operator-Stop</string><!--002--><string>Probe collision</string>" & _
        "<!--003--><string>No-Probe-Hit</string><!--004--><string>Emergency stop terminal</string><!--005--><string>Emergency stop endswitch</string>" & _
        "<!--006--><string>Timeout M949-Command</string><!--007--><string>Axis following error</string><!--008--><string>Machine Hardware Limit</string>" & _
        "<!--009--><string>Machine Software Limit</string><!--010--><string>Probe open</string><!--011--><string>reserved number</string>" & _
        "<!--012--><string>Error EXE-Fail</string><!--013--><string>Error +24 Power supply (&lt;19V,&gt;31V)</string><!--014--><string>Error Power Relais contact</string>" & _
        "<!--015--><string>PICS-Error</string><!--016--><string>No-Air</string><!--017--><string>Too long move Z-axis in emergency mode</string>" & _
        "<!--018--><string>reserved number</string><!--019--><string>PHS Overtorque</string><!--020--><string>reserved number</string>" & _
        "<!--021--><string>Analog Probe: deflection error</string><!--022--><string>PHS Software Limit</string><!--023--><string>PHS Home Error/Move Timeout</string>" & _
        "<!--024--><string>Analog Probe: no valid probe point</string><!--025--><string>Scannen: lost contact</string><!--026--><string>Analog Probe: not initialized</string>" & _
        "<!--027--><string>reserved number</string><!--028--><string>reserved number</string><!--029--><string>PHS not enabled</string>" & _
        "<!--030--><string>Runtime Error</string><!--031--><string>Real time re-entry Error</string><!--032--><string>Error startup controller</string>" & _
        "<!--033--><string>Wrong Mode controller at M949-Command</string><!--034--><string>False M949-Command</string><!--035--><string>Error Power supply Multiwire 12V / 5V</string>" & _
        "<!--036--><string></string><!--037--><string></string>" & _
        "<!--038--><string>Error Joystick deflection out of range (Offset &lt;50 oder &gt;200)</string><!--039--><string>Error in clamping/ unclamping rotary table</string>" & _
        "<!--040--><string>Error Probe change, no second probe defined</string><!--041--><string>Basic Controller software limits to big</string>" & _
        "<!--042--><string></string><!--043--><string></string><!--044--><string></string>" & _
        "<!--045--><string>Error Joystick Bluetooth, no Offset values</string><!--046--><string></string><!--047--><string>Error CNC-Mode change</string>" & _
        "<!--048--><string></string><!--049--><string>Error CNC-Mode change</string><!--050--><string></string><!--051--><string>reserved number</string>" & _
        "<!--052--><string>SP80 / UI80 Error</string><!--053--><string>Multiwire Overrange</string><!--054--><string>PHS initialize Timeout</string>" & _
        "<!--055--><string>PHS communication error</string><!--056--><string>reserved number</string><!--057--><string>Twin drive, deviation axis position</string>" & _
        "<!--058--><string>Error Home double drive axis</string><!--059--><string>Homing was not finished when changing mode</string><!--060--><string></string>" & _
        "<!--061--><string>Robot inside measuring region, axes stopped</string><!--062--><string>Timeout enable drive / abort move</string>" & _
        "<!--063--><string>Error IO-SPI Counter OPTION-Board</string><!--064--><string>Over temperature drive BASIC-Board</string>" & _
        "<!--065--><string>Error +5.2V Power supply (&lt;4.8,&gt;5.8V)</string><!--066--><string>Error +/-15V Power supply (&lt;14.5, &gt;15.5)</string>" & _
        "<!--067--><string>Error drive DC-Power (&lt;40,&gt;150V)</string><!--068--><string>Error external emergency stop</string>" & _
        "<!--069--><string>Error emergency stop circuit, power sens line (EMERG+)</string><!--070--><string>Error emergency stop relais, plausibility check</string>" & _
        "<!--071--><string>Over temperature drive PRO-Board</string><!--072--><string>Error temperatur sensor BASIC-Board</string><!--073--><string>Error temperatur sensor PRO-Board</string>" & _
        "<!--074--><string></string><!--075--><string></string>" & _
        "<!--076--><string>Error SPI-Counter 2-Axis / Vision Board</string><!--077--><string>Error Scanning probe still deflected</string>" & _
        "<!--078--><string>Error external emergency stop channel 2</string><!--079--><string>Error hand terminal emergency stop channel 2</string>" & _
        "<!--080--><string>Tacho voltage overload</string><!--081--><string>Amplifier-Fault over current (HW)</string><!--082--><string>Amplifier-Fault over voltage (HW)</string>" & _
        "<!--083--><string>Amplifier over current (SW)</string>" & _
        "<!--084--><string></string><!--085--><string></string><!--086--><string></string><!--087--><string></string><!--088--><string></string><!--089--><string></string>" & _
        "<!--090--><string>Grease Control: System Error</string><!--091--><string>Grease Control: Reservoir empty</string><!--092--><string>Grease Control: System not present</string>" & _
        "<!--093--><string></string><!--094--><string></string><!--095--><string></string><!--096--><string></string><!--097--><string></string><!--098--><string></string>" & _
        "<!--099--><string>PHS Head Emergency switch</string><!--100--><string>Error Driver Logic</string><!--101--><string>PHS Following error</string>" & _
        "<!--102--><string>PHS Axis D/E 24V Fail</string><!--103--><string>Negative Move typ</string><!--104--><string>Missing Sync</string>" & _
        "<!--105--><string>False parameter Polygon Scan</string><!--106--><string>Error controller, Checksum Error: General, Firmware, DPRAM, EAROM</string>" & _
        "<!--107--><string>Error controller, running PC counter stopped</string><!--108--><string>Zero-deflection, no probe point at end of backmove</string>" & _
        "<!--109--><string>Stationary check axis</string><!--110--><string>PHS ArmFail, Arm Present and ArmLocked-Sensors do not agree</string>" & _
        "<!--111--><string>Buffer Error, Buffer Error DPRAM Enabled and Move Write at same time</string><!--112--><string>Milling-Mode ready input not set</string>" & _
        "<!--113--><string>Error over temperatur PHS</string><!--114--><string>Power save function</string><!--115--><string>Protected controller</string>" & _
        "<!--116--><string>External Amplifier-Fault (HW optionboard)</string><!--117--><string>CMM z-axisprotection +Limit4</string>" & _
        "<!--118--><string>Over current during acceleration</string><!--119--><string>Over current during zero velocity</string>" & _
        "<!--120--><string>Over current during constant movement</string><!--121--><string>Encoder/Tacho check not synchronous</string>" & _
        "<!--122--><string>Error Controller Lock</string><!--123--><string>SP80 Stylusholder removed</string><!--124--><string>Spindle actual rotationspeed under limit</string>" & _
        "<!--125--><string>Integration Limit exeeded</string>" & _
        "<!--126--><string></string><!--127--><string></string><!--128--><string></string><!--129--><string></string>" & _
        "<!--130--><string>EAGLE SmartPad: Watchdog</string><!--131--><string>EAGLE SmartPad: Counter1 Timeout</string><!--132--><string>EAGLE SmartPad: Over-Temperature</string>" & _
        "<!--133--><string>EAGLE SmartPad: Acceleration Sensor</string><!--134--><string>EAGLE SmartPad: Wifi Signal low</string><!--135--><string>EAGLE SmartPad: Battery low</string>" & _
        "<!--136--><string>EAGLE SmartPad: Encryption Error (receive)</string><!--137--><string>EAGLE SmartPad: E-Stop pressed</string>" & _
        "<!--138--><string></string><!--139--><string></string>" & _
        "<!--140--><string>Air valve set wrong</string><!--141--><string>Circle Move: Points not in same planes</string><!--142--><string>Circle Move: wrong radius</string>" & _
        "<!--143--><string>not all axis enabled</string><!--144--><string>Error Dual Arm CMM</string><!--145--><string>Phasing Search Error</string>" & _
        "<!--146--><string>WPDAT setup of parameters wrong/missing</string><!--147--><string></string><!--148--><string></string><!--149--><string></string>" & _
        "<!--150--><string></string><!--151--><string></string><!--152--><string></string><!--153--><string></string><!--154--><string></string>" & _
        "<!--155--><string></string><!--156--><string></string><!--157--><string></string><!--158--><string></string><!--159--><string></string>" & _
        "<!--160--><string></string><!--161--><string></string><!--162--><string></string><!--163--><string></string><!--164--><string></string>" & _
        "<!--165--><string></string><!--166--><string></string><!--167--><string></string><!--168--><string></string><!--169--><string></string>" & _
        "<!--170--><string></string><!--171--><string></string><!--172--><string></string><!--173--><string></string><!--174--><string></string>" & _
        "<!--175--><string></string><!--176--><string></string><!--177--><string></string><!--178--><string></string><!--179--><string></string>" & _
        "<!--180--><string></string><!--181--><string></string><!--182--><string></string><!--183--><string></string><!--184--><string></string>" & _
        "<!--185--><string></string><!--186--><string></string><!--187--><string></string><!--188--><string></string><!--189--><string></string>" & _
        "<!--190--><string></string><!--191--><string></string><!--192--><string></string><!--193--><string></string><!--194--><string></string>" & _
        "<!--195--><string></string><!--196--><string></string><!--197--><string></string><!--198--><string></string><!--199--><string></string>" & _
        "<!--200--><string>Encoder counting error (FPGA)</string><!--201--><string>Error +12V Power supply (&lt;12.5, &gt;12.5)</string>" & _
        "<!--202--><string>Error external emergency stop channel 2</string><!--203--><string>Error safety enable</string><!--204--><string>Error safety PWM gate power</string>" & _
        "<!--205--><string>Error safety PWM gate LS</string><!--206--><string>Error safety PWM gate HS</string><!--207--><string>Error safety I2C bus</string>" & _
        "<!--208--><string>Error safety Eagle Smart Pad</string><!--209--><string>Error safety Firmware</string><!--210--><string>No system clocks found</string>" & _
        "<!--211--><string>Power-up/reset load fault</string><!--212--><string>Watchdog timer fault</string>" & _
        "<!--213--><string></string><!--214--><string></string>" & _
        "<!--215--><string></string><!--216--><string></string><!--217--><string></string><!--218--><string></string><!--219--><string></string>" & _
        "<!--220--><string></string><!--221--><string></string><!--222--><string></string><!--223--><string></string><!--224--><string></string>" & _
        "<!--225--><string></string><!--226--><string></string><!--227--><string></string><!--228--><string></string><!--229--><string></string>" & _
        "<!--230--><string></string><!--231--><string></string><!--232--><string></string><!--233--><string></string><!--234--><string></string>" & _
        "<!--235--><string></string><!--236--><string></string><!--237--><string></string><!--238--><string></string><!--239--><string></string>" & _
        "<!--240--><string></string><!--241--><string></string><!--242--><string></string><!--243--><string></string><!--244--><string></string>" & _
        "<!--245--><string></string><!--246--><string></string><!--247--><string></string><!--248--><string></string><!--249--><string></string>" & _
        "<!--250--><string>Fischer: no Sensor Update</string><!--251--><string>Fischer: sensor out of range</string><!--252--><string>Fischer: startforce too small</string>" & _
        "<!--253--><string>Fischer: Y distance negative</string><!--254--><string>Fischer: startforce out of range</string><!--255--><string>Fischer: endforce out of range</string>" & _
        "<!--256--><string>Fischer: scratch velocity 0 or negativ</string><!--257--><string>Fischer: delay time negativ</string><!--258--><string>Fischer: averaging value wrong</string>" & _
        "</ArrayOfString>")>  _
    Public ReadOnly Property ErrorNames_r6_fischer() As Global.System.Collections.Specialized.StringCollection
        Get
            Return CType(Me("ErrorNames_r6_fischer"),Global.System.Collections.Specialized.StringCollection)
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-8""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" & _
        "<!--000--><string>No-Error</string><!--001--><string>Operator-Stop</string><!--002--><string>Probe collision</string>" & _
        "<!--003--><string>No-Probe-Hit</string><!--004--><string>Emergency stop terminal</string><!--005--><string>Emergency stop endswitch</string>" & _
        "<!--006--><string>Timeout M949-Command</string><!--007--><string>Axis following error</string><!--008--><string>Machine Hardware Limit</string>" & _
        "<!--009--><string>Machine Software Limit</string><!--010--><string>Probe open</string><!--011--><string>reserved number</string>" & _
        "<!--012--><string>Error EXE-Fail</string><!--013--><string>Error +24 Power supply (&lt;19V,&gt;31V)</string><!--014--><string>Error Power Relais contact</string>" & _
        "<!--015--><string>PICS-Error</string><!--016--><string>No-Air</string><!--017--><string>Too long move Z-axis in emergency mode</string>" & _
        "<!--018--><string>reserved number</string><!--019--><string>PHS Overtorque</string><!--020--><string>reserved number</string>" & _
        "<!--021--><string>Analog Probe: deflection error</string><!--022--><string>PHS Software Limit</string><!--023--><string>PHS Home Error/Move Timeout</string>" & _
        "<!--024--><string>Analog Probe: no valid probe point</string><!--025--><string>Scannen: lost contact</string><!--026--><string>Analog Probe: not initialized</string>" & _
        "<!--027--><string>reserved number</string><!--028--><string>reserved number</string><!--029--><string>PHS not enabled</string>" & _
        "<!--030--><string>Runtime Error</string><!--031--><string>Real time re-entry Error</string><!--032--><string>Error startup controller</string>" & _
        "<!--033--><string>Wrong Mode controller at M949-Command</string><!--034--><string>False M949-Command</string><!--035--><string>Error Power supply Multiwire 12V / 5V</string>" & _
        "<!--036--><string></string><!--037--><string></string>" & _
        "<!--038--><string>Error Joystick deflection out of range (Offset &lt;50 oder &gt;200)</string><!--039--><string>Error in clamping/ unclamping rotary table</string>" & _
        "<!--040--><string>Error Probe change, no second probe defined</string><!--041--><string>Basic Controller software limits too big</string>" & _
        "<!--042--><string>Auto detect Probe change Error</string><!--043--><string></string><!--044--><string></string>" & _
        "<!--045--><string>Error Joystick Bluetooth, no Offset values</string><!--046--><string></string><!--047--><string>Error CNC-Mode change</string>" & _
        "<!--048--><string></string><!--049--><string>Error CNC-Mode change</string><!--050--><string>Error Bild CNC not running</string><!--051--><string>reserved number</string>" & _
        "<!--052--><string>SP80 / UI80 Error</string><!--053--><string>Multiwire Overrange</string><!--054--><string>PHS initialize Timeout</string>" & _
        "<!--055--><string>PHS communication error</string><!--056--><string>reserved number</string><!--057--><string>Twin drive, deviation axis position</string>" & _
        "<!--058--><string>Error Home double drive axis</string><!--059--><string>Homing was not finished when changing mode</string><!--060--><string></string>" & _
        "<!--061--><string>Robot inside measuring region, axes stopped</string><!--062--><string>Timeout enable drive / abort move</string>" & _
        "<!--063--><string>Error IO-SPI Counter OPTION-Board</string><!--064--><string>Over temperature drive BASIC-Board</string>" & _
        "<!--065--><string>Error +5.2V Power supply (&lt;4.8,&gt;5.8V)</string><!--066--><string>Error +/-15V Power supply (&lt;14.5, &gt;15.5)</string>" & _
        "<!--067--><string>Error drive DC-Power (&lt;40,&gt;150V)</string><!--068--><string>Error external emergency stop</string>" & _
        "<!--069--><string>Error emergency stop circuit, power sens line (EMERG+)</string><!--070--><string>Error emergency stop relais, plausibility check</string>" & _
        "<!--071--><string>Over temperature drive PRO-Board</string><!--072--><string>Error temperatur sensor BASIC-Board</string><!--073--><string>Error temperatur sensor PRO-Board</string>" & _
        "<!--074--><string></string><!--075--><string></string>" & _
        "<!--076--><string>Error SPI-Counter 2-Axis / Vision Board</string><!--077--><string>Error Scanning probe still deflected</string>" & _
        "<!--078--><string>Error SP80 input present</string><!--079--><string>Error EStop2 toggle signal</string>" & _
        "<!--080--><string>Tacho voltage overload</string><!--081--><string>Amplifier-Fault over current (HW)</string><!--082--><string>Amplifier-Fault over voltage (HW)</string>" & _
        "<!--083--><string>Amplifier over current (SW)</string>" & _
        "<!--084--><string></string><!--085--><string></string><!--086--><string></string><!--087--><string></string><!--088--><string></string><!--089--><string></string>" & _
        "<!--090--><string>Grease Control: System Error</string><!--091--><string>Grease Control: Reservoir empty</string><!--092--><string>Grease Control: System not present</string>" & _
        "<!--093--><string></string><!--094--><string></string><!--095--><string></string><!--096--><string></string><!--097--><string></string><!--098--><string></string>" & _
        "<!--099--><string>PHS Head Emergency switch</string><!--100--><string>Error Driver Logic</string><!--101--><string>PHS Following error</string>" & _
        "<!--102--><string>PHS Axis D/E 24V Fail</string><!--103--><string>Negative Move typ</string><!--104--><string>Missing Sync</string>" & _
        "<!--105--><string>False parameter Polygon Scan</string><!--106--><string>Error controller, Checksum Error: General, Firmware, DPRAM, EAROM</string>" & _
        "<!--107--><string>Error controller, running PC counter stopped</string><!--108--><string>Zero-deflection, no probe point at end of backmove</string>" & _
        "<!--109--><string>Stationary check axis</string><!--110--><string>PHS ArmFail, Arm Present and ArmLocked-Sensors do not agree</string>" & _
        "<!--111--><string>Buffer Error, Buffer Error DPRAM Enabled and Move Write at same time</string><!--112--><string>Milling-Mode ready input not set</string>" & _
        "<!--113--><string>Error over temperatur PHS</string><!--114--><string>Power save function</string><!--115--><string>Protected controller</string>" & _
        "<!--116--><string>External Amplifier-Fault  (HW optionboard)</string><!--117--><string>CMM z-axisprotection  +Limit4</string>" & _
        "<!--118--><string>Over current during acceleration</string><!--119--><string>Over current during zero velocity</string>" & _
        "<!--120--><string>Over current during constant movement</string><!--121--><string>Encoder/Tacho check not synchronous</string>" & _
        "<!--122--><string>Error Controller Lock</string><!--123--><string>SP80 Stylusholder removed</string><!--124--><string>Spindle actual rotationspeed under limit</string>" & _
        "<!--125--><string>Following error ring light</string><!--126--><string>Following error Zoom</string><!--127--><string>softwarelimit ring light</string>" & _
        "<!--128--><string>softwarelimit Zoom</string><!--129--><string></string>" & _
        "<!--130--><string>EAGLE SmartPad: Watchdog</string><!--131--><string>EAGLE SmartPad: Counter1 Timeout</string><!--132--><string>EAGLE SmartPad: Over-Temperature</string>" & _
        "<!--133--><string>EAGLE SmartPad: Acceleration Sensor</string><!--134--><string>EAGLE SmartPad: Wifi Signal low</string><!--135--><string>EAGLE SmartPad: Battery low</string>" & _
        "<!--136--><string>EAGLE SmartPad: Encryption Error (receive)</string><!--137--><string>EAGLE SmartPad: E-Stop pressed</string>" & _
        "<!--138--><string>Milling Buffer Stop</string><!--139--><string>Integration Limit exeeded</string>" & _
        "<!--140--><string>Air valve set wrong</string><!--141--><string>Circle Move: Points not in same planes</string><!--142--><string>Circle Move: wrong radius</string>" & _
        "<!--143--><string>not all axis enabled</string><!--144--><string>Error Dual Arm CMM</string><!--145--><string>Phasing search error</string>" & _
        "<!--146--><string>Error drive DC-Power BL-Board (&lt;40,&gt;150V)</string><!--147--><string>Over temperature drive BL-Board</string>" & _
        "<!--148--><string>Over temperature PTC motor BL-Board</string><!--149--><string>Key switch is not ON</string>" & _
        "<!--150--><string></string><!--151--><string></string><!--152--><string></string><!--153--><string></string><!--154--><string></string>" & _
        "<!--155--><string></string><!--156--><string></string><!--157--><string></string><!--158--><string></string><!--159--><string></string>" & _
        "<!--160--><string></string><!--161--><string></string><!--162--><string></string><!--163--><string></string><!--164--><string></string>" & _
        "<!--165--><string></string><!--166--><string></string><!--167--><string></string><!--168--><string></string><!--169--><string></string>" & _
        "<!--170--><string></string><!--171--><string></string><!--172--><string></string><!--173--><string></string><!--174--><string></string>" & _
        "<!--175--><string></string><!--176--><string></string><!--177--><string></string><!--178--><string></string><!--179--><string></string>" & _
        "<!--180--><string></string><!--181--><string></string><!--182--><string></string><!--183--><string></string><!--184--><string></string>" & _
        "<!--185--><string></string><!--186--><string></string><!--187--><string></string><!--188--><string></string><!--189--><string></string>" & _
        "<!--190--><string></string><!--191--><string></string><!--192--><string></string><!--193--><string></string><!--194--><string></string>" & _
        "<!--195--><string></string><!--196--><string></string><!--197--><string></string><!--198--><string></string><!--199--><string></string>" & _
        "<!--200--><string>Encoder counting error (FPGA)</string><!--201--><string>Error +12V Power supply (&lt;12.5, &gt;12.5)</string>" & _
        "<!--202--><string>Error external emergency stop channel 2</string><!--203--><string></string><!--204--><string>Error Emergency</string>" & _
        "<!--205--><string>Error Emergency ErrRCEarly</string><!--206--><string>Error Emergency ErrRCLate</string><!--207--><string>Error Emergency ErrRCIllegal</string>" & _
        "<!--208--><string>Error Emergency ErrFWEna</string><!--209--><string>Error Emergency Chan1Ena</string><!--210--><string>No system clocks found</string>" & _
        "<!--211--><string>Power-up/reset load fault</string><!--212--><string>Watchdog timer fault</string><!--213--><string>Error ErrChMismatchErr_c</string>" & _
        "<!--214--><string></string>" & _
        "<!--215--><string></string><!--216--><string></string><!--217--><string></string><!--218--><string></string><!--219--><string></string>" & _
        "<!--220--><string></string><!--221--><string></string><!--222--><string></string><!--223--><string></string><!--224--><string></string>" & _
        "<!--225--><string></string><!--226--><string></string><!--227--><string></string><!--228--><string></string><!--229--><string></string>" & _
        "<!--230--><string></string><!--231--><string></string><!--232--><string></string><!--233--><string></string><!--234--><string></string>" & _
        "<!--235--><string></string><!--236--><string></string><!--237--><string></string><!--238--><string></string><!--239--><string></string>" & _
        "<!--240--><string></string><!--241--><string></string><!--242--><string></string><!--243--><string></string><!--244--><string></string>" & _
        "<!--245--><string></string><!--246--><string></string><!--247--><string></string><!--248--><string></string><!--249--><string></string>" & _
        "</ArrayOfString>")>  _
    Public ReadOnly Property ErrorNames_r6_ct() As Global.System.Collections.Specialized.StringCollection
        Get
            Return CType(Me("ErrorNames_r6_ct"),Global.System.Collections.Specialized.StringCollection)
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-8""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" & _
        "<!--000--><string>No-Error</string><!--001--><string>Operator-Stop</string><!--002--><string>Probe collision</string>" & _
        "<!--003--><string>No-Probe-Hit</string><!--004--><string>Emergency stop terminal</string><!--005--><string>Emergency stop endswitch</string>" & _
        "<!--006--><string>Timeout M949-Command</string><!--007--><string>Axis following error</string><!--008--><string>Machine Hardware Limit</string>" & _
        "<!--009--><string>Machine Software Limit</string><!--010--><string>Probe open</string><!--011--><string>reserved number</string>" & _
        "<!--012--><string>Error EXE-Fail</string><!--013--><string>Error +24 Power supply (&lt;19V,&gt;31V)</string><!--014--><string>Error Power Relais contact</string>" & _
        "<!--015--><string>PICS-Error</string><!--016--><string>No-Air</string><!--017--><string>Too long move Z-axis in emergency mode</string>" & _
        "<!--018--><string>reserved number</string><!--019--><string>PHS Overtorque</string><!--020--><string>reserved number</string>" & _
        "<!--021--><string>Analog Probe: deflection error</string><!--022--><string>PHS Software Limit</string><!--023--><string>PHS Home Error/Move Timeout</string>" & _
        "<!--024--><string>Analog Probe: no valid probe point</string><!--025--><string>Scannen: lost contact</string><!--026--><string>Analog Probe: not initialized</string>" & _
        "<!--027--><string>reserved number</string><!--028--><string>reserved number</string><!--029--><string>PHS not enabled</string>" & _
        "<!--030--><string>Runtime Error</string><!--031--><string>Real time re-entry Error</string><!--032--><string>Error startup controller</string>" & _
        "<!--033--><string>Wrong Mode controller at M949-Command</string><!--034--><string>False M949-Command</string><!--035--><string>Error Power supply Multiwire 12V / 5V</string>" & _
        "<!--036--><string>Homing Distance &gt; than 2 * P310</string><!--037--><string>Difference between latched position out of tolerance (P312)</string>" & _
        "<!--038--><string>Error Joystick deflection out of range (Offset &lt;50 oder &gt;200)</string><!--039--><string>Error in clamping/ unclamping rotary table</string>" & _
        "<!--040--><string>Error Probe change, no second probe defined</string><!--041--><string>Basic Controller software limits too big</string>" & _
        "<!--042--><string>Auto detect Probe change Error</string><!--043--><string>absolute position can not be calculated (wrong latched position)</string><!--044--><string></string>" & _
        "<!--045--><string>Error Joystick Bluetooth, no Offset values</string><!--046--><string></string><!--047--><string>Error CNC-Mode change</string>" & _
        "<!--048--><string></string><!--049--><string>Error CNC-Mode change</string><!--050--><string>Error Bild CNC not running</string><!--051--><string>reserved number</string>" & _
        "<!--052--><string>SP80 / UI80 Error</string><!--053--><string>Multiwire Overrange</string><!--054--><string>PHS initialize Timeout</string>" & _
        "<!--055--><string>PHS communication error</string><!--056--><string>reserved number</string><!--057--><string>Twin drive, deviation axis position</string>" & _
        "<!--058--><string>Error Home double drive axis</string><!--059--><string>Homing was not finished when changing mode</string><!--060--><string></string>" & _
        "<!--061--><string>Robot inside measuring region, axes stopped</string><!--062--><string>Timeout enable drive / abort move</string>" & _
        "<!--063--><string>Error IO-SPI Counter OPTION-Board</string><!--064--><string>Over temperature drive BASIC-Board</string>" & _
        "<!--065--><string>Error +5.2V Power supply (&lt;4.8,&gt;5.8V)</string><!--066--><string>Error +/-15V Power supply (&lt;14.5, &gt;15.5)</string>" & _
        "<!--067--><string>Error drive DC-Power (&lt;40,&gt;150V)</string><!--068--><string>Error external emergency stop</string>" & _
        "<!--069--><string>Error emergency stop circuit, power sens line (EMERG+)</string><!--070--><string>Error emergency stop relais, plausibility check</string>" & _
        "<!--071--><string>Over temperature drive PRO-Board</string><!--072--><string>Error temperatur sensor BASIC-Board</string><!--073--><string>Error temperatur sensor PRO-Board</string>" & _
        "<!--074--><string></string><!--075--><string></string>" & _
        "<!--076--><string>Error SPI-Counter 2-Axis / Vision Board</string><!--077--><string>Error Scanning probe still deflected</string>" & _
        "<!--078--><string>Error SP80 input present</string><!--079--><string>Error EStop2 toggle signal</string>" & _
        "<!--080--><string>Tacho voltage overload</string><!--081--><string>Amplifier-Fault over current (HW)</string><!--082--><string>Amplifier-Fault over voltage (HW)</string>" & _
        "<!--083--><string>Amplifier over current (SW)</string>" & _
        "<!--084--><string></string><!--085--><string></string><!--086--><string></string><!--087--><string></string><!--088--><string></string><!--089--><string></string>" & _
        "<!--090--><string>Grease Control: System Error</string><!--091--><string>Grease Control: Reservoir empty</string><!--092--><string>Grease Control: System not present</string>" & _
        "<!--093--><string></string><!--094--><string></string><!--095--><string></string><!--096--><string></string><!--097--><string></string><!--098--><string></string>" & _
        "<!--099--><string>PHS Head Emergency switch</string><!--100--><string>Error Driver Logic</string><!--101--><string>PHS Following error</string>" & _
        "<!--102--><string>PHS Axis D/E 24V Fail</string><!--103--><string>Negative Move typ</string><!--104--><string>Missing Sync</string>" & _
        "<!--105--><string>False parameter Polygon Scan</string><!--106--><string>Error controller, Checksum Error: General, Firmware, DPRAM, EAROM</string>" & _
        "<!--107--><string>Error controller, running PC counter stopped</string><!--108--><string>Zero-deflection, no probe point at end of backmove</string>" & _
        "<!--109--><string>Stationary check axis</string><!--110--><string>PHS ArmFail, Arm Present and ArmLocked-Sensors do not agree</string>" & _
        "<!--111--><string>Buffer Error, Buffer Error DPRAM Enabled and Move Write at same time</string><!--112--><string>Milling-Mode ready input not set</string>" & _
        "<!--113--><string>Error over temperatur PHS</string><!--114--><string>Power save function</string><!--115--><string>Protected controller</string>" & _
        "<!--116--><string>External Amplifier-Fault  (HW optionboard)</string><!--117--><string>CMM z-axisprotection  +Limit4</string>" & _
        "<!--118--><string>Over current during acceleration</string><!--119--><string>Over current during zero velocity</string>" & _
        "<!--120--><string>Over current during constant movement</string><!--121--><string>Encoder/Tacho check not synchronous</string>" & _
        "<!--122--><string>Configured feature is not available (License)</string><!--123--><string>SP80 Stylusholder removed</string><!--124--><string>Spindle actual rotationspeed under limit</string>" & _
        "<!--125--><string>Following error ring light</string><!--126--><string>Following error Zoom</string><!--127--><string>softwarelimit ring light</string>" & _
        "<!--128--><string>softwarelimit Zoom</string><!--129--><string></string>" & _
        "<!--130--><string>EAGLE SmartPad: Watchdog</string><!--131--><string>EAGLE SmartPad: Counter1 Timeout</string><!--132--><string>EAGLE SmartPad: Over-Temperature</string>" & _
        "<!--133--><string>EAGLE SmartPad: Acceleration Sensor</string><!--134--><string>EAGLE SmartPad: Wifi Signal low</string><!--135--><string>EAGLE SmartPad: Battery low</string>" & _
        "<!--136--><string>EAGLE SmartPad: Encryption Error (receive)</string><!--137--><string>EAGLE SmartPad: E-Stop pressed</string>" & _
        "<!--138--><string>Milling Buffer Stop</string><!--139--><string>Integration Limit exeeded</string>" & _
        "<!--140--><string>Air valve set wrong</string><!--141--><string>Circle Move: Points not in same planes</string><!--142--><string>Circle Move: wrong radius</string>" & _
        "<!--143--><string>not all axis enabled</string><!--144--><string>Error Dual Arm CMM</string><!--145--><string>Phasing search error</string>" & _
        "<!--146--><string>Error drive DC-Power BL-Board (&lt;40,&gt;150V)</string><!--147--><string>Over temperature drive BL-Board</string>" & _
        "<!--148--><string>Over temperature PTC motor BL-Board</string><!--149--><string>Key switch is not ON</string>" & _
        "<!--150--><string></string><!--151--><string></string><!--152--><string></string><!--153--><string></string><!--154--><string></string>" & _
        "<!--155--><string></string><!--156--><string></string><!--157--><string></string><!--158--><string></string><!--159--><string></string>" & _
        "<!--160--><string></string><!--161--><string></string><!--162--><string></string><!--163--><string></string><!--164--><string></string>" & _
        "<!--165--><string></string><!--166--><string></string><!--167--><string></string><!--168--><string></string><!--169--><string></string>" & _
        "<!--170--><string></string><!--171--><string></string><!--172--><string></string><!--173--><string></string><!--174--><string></string>" & _
        "<!--175--><string></string><!--176--><string></string><!--177--><string></string><!--178--><string></string><!--179--><string></string>" & _
        "<!--180--><string></string><!--181--><string></string><!--182--><string></string><!--183--><string></string><!--184--><string></string>" & _
        "<!--185--><string></string><!--186--><string></string><!--187--><string></string><!--188--><string></string><!--189--><string></string>" & _
        "<!--190--><string></string><!--191--><string></string><!--192--><string></string><!--193--><string></string><!--194--><string></string>" & _
        "<!--195--><string></string><!--196--><string></string><!--197--><string></string><!--198--><string></string><!--199--><string></string>" & _
        "<!--200--><string>Encoder counting error (FPGA)</string><!--201--><string>Error +12V Power supply (&lt;12.5, &gt;12.5)</string>" & _
        "<!--202--><string>Error external emergency stop channel 2</string><!--203--><string></string><!--204--><string>Error Emergency</string>" & _
        "<!--205--><string>Error Emergency ErrRCEarly</string><!--206--><string>Error Emergency ErrRCLate</string><!--207--><string>Error Emergency ErrRCIllegal</string>" & _
        "<!--208--><string>Error Emergency ErrFWEna</string><!--209--><string>Error Emergency Chan1Ena</string><!--210--><string>No system clocks found</string>" & _
        "<!--211--><string>Power-up/reset load fault</string><!--212--><string>Watchdog timer fault</string><!--213--><string>Error ErrChMismatchErr_c</string>" & _
        "<!--214--><string></string>" & _
        "<!--215--><string></string><!--216--><string></string><!--217--><string></string><!--218--><string></string><!--219--><string></string>" & _
        "<!--220--><string></string><!--221--><string></string><!--222--><string></string><!--223--><string></string><!--224--><string></string>" & _
        "<!--225--><string></string><!--226--><string></string><!--227--><string></string><!--228--><string></string><!--229--><string></string>" & _
        "<!--230--><string></string><!--231--><string></string><!--232--><string></string><!--233--><string></string><!--234--><string></string>" & _
        "<!--235--><string></string><!--236--><string></string><!--237--><string></string><!--238--><string></string><!--239--><string></string>" & _
        "<!--240--><string></string><!--241--><string></string><!--242--><string></string><!--243--><string></string><!--244--><string></string>" & _
        "<!--245--><string></string><!--246--><string></string><!--247--><string></string><!--248--><string></string><!--249--><string></string>" & _
        "</ArrayOfString>")>  _
    Public ReadOnly Property ErrorNames_r6() As Global.System.Collections.Specialized.StringCollection
        Get
            Return CType(Me("ErrorNames_r6"),Global.System.Collections.Specialized.StringCollection)
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-8""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" & _
        "<!--000--><string>No-Error </string><!--001--><string>Operator-Stop </string><!--002--><string>Probe collision </string>" & _
        "<!--003--><string>No-Probe-Hit </string><!--004--><string>Emergency stop terminal </string><!--005--><string>Emergency stop endswitch </string>" & _
        "<!--006--><string>Timeout M949-Command </string><!--007--><string>Axis following error</string><!--008--><string>Machine Hardware Limit </string>" & _
        "<!--009--><string>Machine Software Limit </string><!--010--><string>Probe open </string><!--011--><string>reserved number</string>" & _
        "<!--012--><string>Error EXE-Fail </string><!--013--><string>Error +24 Power supply (&lt;19V,&gt;31V)</string><!--014--><string>Error Power Relais contact </string>" & _
        "<!--015--><string>PICS-Error </string><!--016--><string>No-Air</string><!--017--><string>Too long move Z-axis in emergency mode</string>" & _
        "<!--018--><string>reserved number</string><!--019--><string>PHS Overtorque </string><!--020--><string>reserved number</string>" & _
        "<!--021--><string>Analog Probe: deflection error</string><!--022--><string>PHS Software Limit </string><!--023--><string>PHS Home Error/Move Timeout</string>" & _
        "<!--024--><string>Analog Probe: no valid probe point </string><!--025--><string>Scannen: lost contact </string><!--026--><string>Analog Probe: not initialized </string>" & _
        "<!--027--><string>reserved number </string><!--028--><string>reserved number </string><!--029--><string>PHS not enabled</string>" & _
        "<!--030--><string>Runtime Error </string><!--031--><string>Real time re-entry Error </string><!--032--><string>Error startup controller </string>" & _
        "<!--033--><string>Wrong Mode controller at M949-Command</string><!--034--><string>False M949-Command</string><!--035--><string>Error Power supply Multiwire 12V / 5V</string>" & _
        "<!--036--><string>Homing Distance &gt; than 2 * P310</string><!--037--><string>Difference between latched position out of tolerance (P312)</string>" & _
        "<!--038--><string>Error Joystick deflection out of range (Offset &lt;50 oder &gt;200)</string><!--039--><string>Error in clamping/ unclamping rotary table</string>" & _
        "<!--040--><string>Error Probe change, no second probe defined</string><!--041--><string>Basic Controller software limits too big</string>" & _
        "<!--042--><string>Auto detect Probe change Error</string><!--043--><string>absolute position can not be calculated (wrong latched position)</string><!--044--><string></string>" & _
        "<!--045--><string>Error Joystick Bluetooth, no Offset values</string><!--046--><string></string><!--047--><string>Error CNC-Mode change</string>" & _
        "<!--048--><string></string><!--049--><string>Error CNC-Mode change</string><!--050--><string></string><!--051--><string>reserved number </string>" & _
        "<!--052--><string>SP80 / UI80 Error</string><!--053--><string>Multiwire Overrange</string><!--054--><string>PHS initialize Timeout</string>" & _
        "<!--055--><string>PHS communication error</string><!--056--><string>reserved number</string><!--057--><string>Twin drive, deviation axis position</string>" & _
        "<!--058--><string>Error Home double drive axis</string><!--059--><string>Homing was not finished when changing mode</string><!--060--><string></string>" & _
        "<!--061--><string>Robot inside measuring region, axes stopped</string><!--062--><string>Timeout enable drive / abort move</string>" & _
        "<!--063--><string>Error IO-SPI Counter OPTION-Board</string><!--064--><string>Over temperature drive BASIC-Board</string>" & _
        "<!--065--><string>Error +5.2V Power supply (&lt;4.8,&gt;5.8V)</string><!--066--><string>Error +/-15VA Power supply </string>" & _
        "<!--067--><string>Error drive DC-Power (&lt;40,&gt;150V)</string><!--068--><string>Error external emergency stop</string>" & _
        "<!--069--><string>Error emergency stop circuit, power sens line (EMERG+)</string><!--070--><string>Error emergency stop relais, plausibility check</string>" & _
        "<!--071--><string>Over temperature drive PRO-Board</string><!--072--><string>Error temperatur sensor BASIC-Board</string><!--073--><string>Error temperatur sensor PRO-Board</string>" & _
        "<!--074--><string></string><!--075--><string></string>" & _
        "<!--076--><string>Error SPI-Counter 2-Axis / Vision Board</string><!--077--><string>Error Scanning probe still deflected</string>" & _
        "<!--078--><string>Error SP80 input present AND P781!=1080</string><!--079--><string>Error EStop2 toggle signal</string>" & _
        "<!--080--><string>Tacho voltage overload</string><!--081--><string>Amplifier-Fault over current (HW)</string><!--082--><string>Amplifier-Fault over voltage (HW)</string>" & _
        "<!--083--><string>Amplifier over current (SW) </string>" & _
        "<!--084--><string></string><!--085--><string></string><!--086--><string></string><!--087--><string></string><!--088--><string></string><!--089--><string></string>" & _
        "<!--090--><string>Grease Control: System Error</string><!--091--><string>Grease Control: Reservoir empty</string><!--092--><string>Grease Control: System not present </string>" & _
        "<!--093--><string></string><!--094--><string></string><!--095--><string></string><!--096--><string></string><!--097--><string></string><!--098--><string></string>" & _
        "<!--099--><string>PHS Head Emergency switch</string><!--100--><string>Error Driver Logic</string><!--101--><string>PHS Following error</string>" & _
        "<!--102--><string>PHS Axis D/E 24V Fail</string><!--103--><string>Negative Move typ </string><!--104--><string>Missing Sync</string>" & _
        "<!--105--><string>False parameter Polygon Scan</string><!--106--><string>Error controller, Checksum Error: General, Firmware, DPRAM, EAROM</string>" & _
        "<!--107--><string>Error controller, running PC counter stopped</string><!--108--><string>Zero-deflection, no probe point at end of backmove</string>" & _
        "<!--109--><string>Stationary check axis</string><!--110--><string>PHS ArmFail, Arm Present and ArmLocked-Sensors do not agree</string>" & _
        "<!--111--><string>Buffer Error, Buffer Error DPRAM Enabled and Move Write at same time</string><!--112--><string>Milling-Mode ready input not set</string>" & _
        "<!--113--><string>Error over temperatur PHS</string><!--114--><string>Power save function</string><!--115--><string>Protected controller</string>" & _
        "<!--116--><string>External Amplifier-Fault (HW optionboard)</string><!--117--><string>CMM z-axisprotection +Limit4</string>" & _
        "<!--118--><string>Over current during acceleration</string><!--119--><string>Over current during zero velocity</string>" & _
        "<!--120--><string>Over current during constant movement</string><!--121--><string>Encoder/Tacho check not synchronous</string>" & _
        "<!--122--><string>Error Controller Lock</string><!--123--><string>SP80 Stylusholder removed</string><!--124--><string>Spindle actual rotation speed under limit</string>" & _
        "<!--125--><string>Following error ring light</string><!--126--><string>Following error Zoom </string><!--127--><string>softwarelimit ring light</string>" & _
        "<!--128--><string>softwarelimit Zoom</string><!--129--><string></string>" & _
        "<!--130--><string>EAGLE SmartPad: Watchdog</string><!--131--><string>EAGLE SmartPad: Counter1 Timeout</string><!--132--><string>EAGLE SmartPad: Over-Temperature</string>" & _
        "<!--133--><string>EAGLE SmartPad: Acceleration Sensor</string><!--134--><string>EAGLE SmartPad: Wifi Signal low</string><!--135--><string>EAGLE SmartPad: Battery low</string>" & _
        "<!--136--><string>EAGLE SmartPad: Encryption Error (receive)</string><!--137--><string>EAGLE SmartPad: E-Stop pressed</string>" & _
        "<!--138--><string>Milling Buffer Stop</string><!--139--><string>Integration Limit exeeded</string>" & _
        "<!--140--><string>Air valve set wrong</string><!--141--><string>Circle Move: Points not in same planes</string><!--142--><string>Circle Move: wrong radius</string>" & _
        "<!--143--><string>not all axis enabled</string><!--144--><string>Error Dual Arm CMM</string><!--145--><string>Phasing search error</string>" & _
        "<!--146--><string>Error drive DC-Power BL-Board (&lt;40,&gt;150V)</string><!--147--><string>Over temperature drive BL-Board</string>" & _
        "<!--148--><string>Over temperature PTC motor BL-Board</string>" & _
        "</ArrayOfString>")>  _
    Public ReadOnly Property ErrorNamesWpc2040() As Global.System.Collections.Specialized.StringCollection
        Get
            Return CType(Me("ErrorNamesWpc2040"),Global.System.Collections.Specialized.StringCollection)
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-8""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" & _
        "<!--000--><string>No-Error </string><!--001--><string>Operator-Stop </string><!--002--><string>Probe collision </string>" & _
        "<!--003--><string>No-Probe-Hit </string><!--004--><string>Emergency stop terminal </string><!--005--><string>Emergency stop endswitch </string>" & _
        "<!--006--><string>Timeout M949-Command </string><!--007--><string>Axis following error</string><!--008--><string>Machine Hardware Limit </string>" & _
        "<!--009--><string>Machine Software Limit </string><!--010--><string>Probe open </string><!--011--><string>reserved number</string>" & _
        "<!--012--><string>Error EXE-Fail </string><!--013--><string>Error +24 Power supply (&lt;19V,&gt;31V)</string><!--014--><string>Error Power Relais contact </string>" & _
        "<!--015--><string>PICS-Error </string><!--016--><string>No-Air</string><!--017--><string>Too long move Z-axis in emergency mode</string>" & _
        "<!--018--><string>reserved number</string><!--019--><string>PHS Overtorque </string><!--020--><string>reserved number</string>" & _
        "<!--021--><string>Analog Probe: deflection error</string><!--022--><string>PHS Software Limit </string><!--023--><string>PHS Home Error/Move Timeout</string>" & _
        "<!--024--><string>Analog Probe: no valid probe point </string><!--025--><string>Scannen: lost contact </string><!--026--><string>Analog Probe: not initialized </string>" & _
        "<!--027--><string>reserved number </string><!--028--><string>reserved number </string><!--029--><string>PHS not enabled</string>" & _
        "<!--030--><string>Runtime Error </string><!--031--><string>Real time re-entry Error </string><!--032--><string>Error startup controller </string>" & _
        "<!--033--><string>Wrong Mode controller at M949-Command</string><!--034--><string>False M949-Command</string><!--035--><string>Error Power supply Multiwire 12V / 5V</string>" & _
        "<!--036--><string></string><!--037--><string></string>" & _
        "<!--038--><string>Error Joystick deflection out of range (Offset &lt;50 oder &gt;200)</string><!--039--><string>Error in clamping/ unclamping rotary table</string>" & _
        "<!--040--><string>Error Probe change, no seconded probe defined</string><!--041--><string>Basic Controller software limits too big</string>" & _
        "<!--042--><string></string><!--043--><string></string><!--044--><string></string>" & _
        "<!--045--><string>Error Joystick Bluetooth, no Offset values</string><!--046--><string></string><!--047--><string>Error CNC-Mode change</string>" & _
        "<!--048--><string></string><!--049--><string>Error CNC-Mode change</string><!--050--><string></string><!--051--><string>reserved number </string>" & _
        "<!--052--><string>SP80 / UI80 Error</string><!--053--><string>Multiwire Overrange</string><!--054--><string>PHS initialize Timeout</string>" & _
        "<!--055--><string>PHS communication error</string><!--056--><string>reserved number</string><!--057--><string>Twin drive, deviation axis position</string>" & _
        "<!--058--><string>Error Home double drive axis</string><!--059--><string>Homing was not finished when changing mode</string><!--060--><string></string>" & _
        "<!--061--><string>Robot inside measuring region, axes stopped</string><!--062--><string>Timeout enable drive / abort move</string>" & _
        "<!--063--><string>Error IO-SPI Counter OPTION-Board</string><!--064--><string>Over temperature drive BASIC-Board</string>" & _
        "<!--065--><string>Error +5.2V Power supply (&lt;4.8,&gt;5.8V)</string><!--066--><string>Error +/-15VA Power supply </string>" & _
        "<!--067--><string>Error drive DC-Power (&lt;40,&gt;150V)</string><!--068--><string>Error external emergency stop</string>" & _
        "<!--069--><string>Error emergency stop circuit, power sens line (EMERG+)</string><!--070--><string>Error emergency stop relais, plausibility check</string>" & _
        "<!--071--><string>Over temperature drive PRO-Board</string><!--072--><string>Error temperatur sensor BASIC-Board</string><!--073--><string>Error temperatur sensor PRO-Board</string>" & _
        "<!--074--><string></string><!--075--><string></string>" & _
        "<!--076--><string>Error SPI-Counter 2-Axis / Vision Board</string><!--077--><string>Error Scanning probe still deflected</string>" & _
        "<!--078--><string></string><!--079--><string>Error EStop2 toggle signal</string>" & _
        "<!--080--><string>Tacho voltage overload</string><!--081--><string>Amplifier-Fault over current (HW)</string><!--082--><string>Amplifier-Fault over voltage (HW)</string>" & _
        "<!--083--><string>Amplifier over current (SW) </string>" & _
        "<!--084--><string></string><!--085--><string></string><!--086--><string></string><!--087--><string></string><!--088--><string></string><!--089--><string></string>" & _
        "<!--090--><string>Grease Control: System Error</string><!--091--><string>Grease Control: Reservoir empty</string><!--092--><string>Grease Control: System not present </string>" & _
        "<!--093--><string></string><!--094--><string></string><!--095--><string></string><!--096--><string></string><!--097--><string></string><!--098--><string></string>" & _
        "<!--099--><string>PHS Head Emergency switch</string><!--100--><string>Error Driver Logic</string><!--101--><string>PHS Following error</string>" & _
        "<!--102--><string>PHS Axis D/E 24V Fail</string><!--103--><string>Negative Move typ </string><!--104--><string>Missing Sync</string>" & _
        "<!--105--><string>False parameter Polygon Scan</string><!--106--><string>Error controller, Checksum Error: General, Firmware, DPRAM, EAROM</string>" & _
        "<!--107--><string>Error controller, running PC counter stopped</string><!--108--><string>Zero-deflection, no probe point at end of backmove</string>" & _
        "<!--109--><string>Stationary check axis</string><!--110--><string>PHS ArmFail, Arm Present and ArmLocked-Sensors do not agree</string>" & _
        "<!--111--><string>Buffer Error, Buffer Error DPRAM Enabled and Move Write at same time</string><!--112--><string>Milling-Mode ready input not set</string>" & _
        "<!--113--><string>Error over temperatur PHS</string><!--114--><string>Power save function</string><!--115--><string>Protected controller</string>" & _
        "<!--116--><string>External Amplifier-Fault (HW optionboard)</string><!--117--><string>CMM z-axisprotection +Limit4</string>" & _
        "<!--118--><string>Over current during acceleration</string><!--119--><string>Over current during zero velocity</string>" & _
        "<!--120--><string>Over current during constant movement</string><!--121--><string>Encoder/Tacho check not synchronous</string>" & _
        "<!--122--><string>Error Controller Lock</string><!--123--><string>SP80 Stylusholder removed</string><!--124--><string>Spindle actual rotation speed under limit</string>" & _
        "<!--125--><string>Following error ring light</string><!--126--><string>Following error Zoom </string><!--127--><string>softwarelimit ring light</string>" & _
        "<!--128--><string>softwarelimit Zoom</string><!--129--><string></string>" & _
        "<!--130--><string>EAGLE SmartPad: Watchdog</string><!--131--><string>EAGLE SmartPad: Counter1 Timeout</string><!--132--><string>EAGLE SmartPad: Over-Temperature</string>" & _
        "<!--133--><string>EAGLE SmartPad: Acceleration Sensor</string><!--134--><string>EAGLE SmartPad: Wifi Signal low</string><!--135--><string>EAGLE SmartPad: Battery low</string>" & _
        "<!--136--><string>EAGLE SmartPad: Encryption Error (receive)</string><!--137--><string>EAGLE SmartPad: E-Stop pressed</string>" & _
        "<!--138--><string>Milling Buffer Stop</string><!--139--><string>Integration Limit exeeded</string>" & _
        "<!--140--><string>Air valve set wrong</string><!--141--><string>Circle Move: Points not in same planes</string><!--142--><string>Circle Move: wrong radius</string>" & _
        "<!--143--><string>not all axis enabled</string><!--144--><string>Error Dual Arm CMM</string><!--145--><string>Phasing search error</string>" & _
        "<!--146--><string>Error drive DC-Power BL-Board (&lt;40,&gt;150V)</string><!--147--><string>Over temperature drive BL-Board</string>" & _
        "<!--148--><string>Over temperature PTC motor BL-Board</string><!--149--><string>Key switch is not ON</string>" & _
        "</ArrayOfString>")>  _
    Public ReadOnly Property ErrorNamesWpc2040_CT() As Global.System.Collections.Specialized.StringCollection
        Get
            Return CType(Me("ErrorNamesWpc2040_CT"),Global.System.Collections.Specialized.StringCollection)
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-8""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" & _
        "<!--0--><string>No Error</string><!--1--><string>Operator Stop</string><!--2--><string>Probe Collision</string><!--3--><string>No Probe Hit</string>" & _
        "<!--4--><string>Emergency Stop</string><!--5--><string>Emergency Limit Switch</string><!--6--><string>Internal Error</string><!--7--><string>Following Error</string>" & _
        "<!--8--><string>Hardware Limit Switch</string><!--9--><string>Software Limit</string><!--10--><string>Probe open</string><!--11--><string>Probe open (Metromec)</string>" & _
        "<!--12--><string>EXE Fail</string><!--13--><string>Power Fail 24V</string><!--14--><string>Servo Fault</string><!--15--><string>PICS Error</string>" & _
        "<!--16--><string>Air Supply</string><!--17--><string>Z-axis moved too far</string><!--18--><string>PHS not Homed</string><!--19--><string>PHS Error</string>" & _
        "<!--20--><string>PHS Target</string><!--21--><string>Probe too far Deflected</string><!--22--><string>PHS Software Limit</string><!--23--><string></string>" & _
        "<!--24--><string>Measure Point Detection</string><!--25--><string>Scan Touch Loss</string><!--26--><string>Measure Sensor Initialization</string>" & _
        "<!--27--><string>Measure Sensor Offset Detection</string><!--28--><string></string><!--29--><string></string>" & _
        "<!--30--><string>PMAC Runtime</string><!--31--><string>PMAC Real Time Re-entry</string><!--32--><string>Initialization</string>" & _
        "<!--33--><string>Illegal Parameterization/Command</string><!--34--><string></string><!--35--><string>AC2/SP600 Probe</string>" & _
        "<!--36--><string>Macro communication</string><!--37--><string>DAQ status</string><!--38--><string></string><!--39--><string></string>" & _
        "<!--40--><string>Probe change</string><!--41--><string></string><!--42--><string></string><!--43--><string></string><!--44--><string></string>" & _
        "<!--45--><string>Joystick</string><!--46--><string>No CNC controller</string><!--47--><string>CNC change</string><!--48--><string></string>" & _
        "<!--49--><string>Joystick change</string><!--50--><string></string><!--51--><string>ACx, Card Busy Bit</string><!--52--><string>SP80/U180</string>" & _
        "<!--53--><string></string><!--54--><string></string><!--55--><string>PHS/PMAC time out</string><!--56--><string>Joystick mode internal</string>" & _
        "<!--57--><string>Two-side drive</string><!--58--><string></string><!--59--><string></string><!--60--><string></string><!--61--><string></string>" & _
        "<!--62--><string>Time out</string></ArrayOfString>")>  _
    Public ReadOnly Property ErrorNamesWpc2030() As Global.System.Collections.Specialized.StringCollection
        Get
            Return CType(Me("ErrorNamesWpc2030"),Global.System.Collections.Specialized.StringCollection)
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-8""?><ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" & _
        "<!--0--> <string>No limit</string><!--1--> <string></string><!--2--> <string></string><!--3--> <string></string><!--4--> <string></string>" & _
        "<!--5--> <string>Limit+ 1</string><!--6--> <string>Limit+ 2</string><!--7--> <string>Limit+ 3</string><!--8--> <string>Limit+ 4</string>" & _
        "<!--9--> <string>Limit- 1</string><!--10--><string>Limit- 2</string><!--11--><string>Limit- 3</string><!--12--><string>Limit- 4</string>" & _
        "<!--13--><string>Ref. Flag 1</string><!--14--><string>Ref. Flag 2</string><!--15--><string>Ref. Flag 3</string><!--16--><string>Ref. Flag 4</string>" & _
        "<!--17--><string>Readhead Limit 1</string><!--18--><string>Readhead Limit 2</string><!--19--><string>Readhead Limit 3</string><!--20--><string>Readhead Limit 4</string>" & _
        "<!--21--><string>Readhead LimitP 1</string><!--22--><string>Readhead LimitP 2</string><!--23--><string>Readhead LimitP 3</string><!--24--><string>Readhead LimitP 4</string>" & _
        "</ArrayOfString>")>  _
    Public ReadOnly Property HardwareLimitNamesWpc2040() As String()
        Get
            Return CType(Me("HardwareLimitNamesWpc2040"),String())
        End Get
    End Property
End Class
