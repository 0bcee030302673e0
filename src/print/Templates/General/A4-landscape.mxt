<?xml version="1.0" encoding="utf-8"?>
<!-- Print template of the GIS engine stand-in (stubs/Esri/MxFile.vb): A4 landscape, centimetres,
     map on the left, title block and placeholders on the right. -->
<PageLayoutDocument version="1">
  <Page units="esriCentimeters" form="esriPageFormA4" orientation="2" width="29.7" height="21" mapping="esriPageMappingCrop" />
  <Rectangle xmin="1" ymin="1" xmax="28.7" ymax="20" outline="#000000" width="1.5" fill="" />
  <MapFrame xmin="1.5" ymin="1.5" xmax="21.5" ymax="19.5" name="Layers" referenceScale="0" mapUnits="esriMeters" />
  <Text x="25.1" y="18.5" size="20" font="宋体" color="#000000" bold="true" italic="false" underline="false" align="esriTHACenter" valign="esriTVACenter" spacing="0" leading="0" angle="0">宗地图</Text>
  <Rectangle xmin="22" ymin="1.5" xmax="28.2" ymax="7.5" outline="#000000" width="0.75" fill="" />
  <Text x="22.4" y="6.8" size="10" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">比例尺：</Text>
  <Text x="24.6" y="6.8" size="10" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">1:500</Text>
  <Text x="22.4" y="5.6" size="10" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">绘图员：</Text>
  <Text x="24.6" y="5.6" size="10" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">&lt;&lt;绘图员&gt;&gt;</Text>
  <Text x="22.4" y="4.4" size="10" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">绘图日期：</Text>
  <Text x="24.6" y="4.4" size="10" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">&lt;&lt;绘图日期&gt;&gt;</Text>
  <Text x="22.4" y="3.2" size="10" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">审核员：</Text>
  <Text x="24.6" y="3.2" size="10" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">&lt;&lt;审核员&gt;&gt;</Text>
  <Text x="22.4" y="2" size="10" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">审核日期：</Text>
  <Text x="24.6" y="2" size="10" font="宋体" color="#000000" bold="false" italic="false" underline="false" align="esriTHALeft" valign="esriTVACenter" spacing="0" leading="0" angle="0">&lt;&lt;审核日期&gt;&gt;</Text>
</PageLayoutDocument>
