<?xml version="1.0" encoding="utf-8"?>
<!-- Print template of the GIS engine stand-in (stubs/Esri/MxFile.vb): A4 portrait, centimetres,
     y up from the lower-left corner of the page. The texts in << >> and "1:500" are placeholders
     that the print module replaces. -->
<PageLayoutDocument version="1">
  <Page units="esriCentimeters" form="esriPageFormA4" orientation="1" width="21" height="29.7" mapping="esriPageMappingCrop" />
  <Rectangle xmin="1" ymin="1" xmax="20" ymax="28.7" outline="#000000" width="1.5" fill="" />
  <Text x="10.5" y="27.7" size="22" font="宋体" color="#000000" bold="true" italic="false" underline="false" align="esriTHACenter" valign="esriTVACenter" spacing="0" leading="0" angle="0">宗地图</Text>
  <MapFrame xmin="1.5" ymin="5.3" xmax="19.5" ymax="26.7" name="Layers" referenceScale="0" mapUnits="esriMeters" />
  <Rectangle xmin="1.5" ymin="1.5" xmax="19.5" ymax="4.8" outline="#000000" width="0.75" fill="" />
  <Text x="2" y="4.1" size="11" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">比例尺：</Text>
  <Text x="4.5" y="4.1" size="11" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">1:500</Text>
  <Text x="2" y="3.1" size="11" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">绘图员：</Text>
  <Text x="4.5" y="3.1" size="11" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">&lt;&lt;绘图员&gt;&gt;</Text>
  <Text x="11" y="3.1" size="11" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">绘图日期：</Text>
  <Text x="13.5" y="3.1" size="11" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">&lt;&lt;绘图日期&gt;&gt;</Text>
  <Text x="2" y="2.1" size="11" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">审核员：</Text>
  <Text x="4.5" y="2.1" size="11" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">&lt;&lt;审核员&gt;&gt;</Text>
  <Text x="11" y="2.1" size="11" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">审核日期：</Text>
  <Text x="13.5" y="2.1" size="11" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">&lt;&lt;审核日期&gt;&gt;</Text>
</PageLayoutDocument>
