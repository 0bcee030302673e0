/*
 * Builds and prints shop price labels through the ThermalLabel SDK. The constructor looks for the
 * named printer among the installed Windows printers and, only when it is found, creates one
 * PrintJob that both PrintLabelsTienda overloads reuse. For each ILabelTienda, CreateLabelTienda
 * lays out a 3.8 cm wide label: brand, the name split over two lines, an attribute and season
 * line, a Code39 barcode of the SKU, the SKU and reference as text, and a price block chosen by
 * two flags. The overloads return the Id of each label they print.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Neodynamic.SDK.Printing;
using System.Configuration;
using System.Windows.Forms;


namespace Print
{
    public class Logic_Print_Etiquetas
    {

        #region ---- propiedades -----

        /// <summary>
        /// The exact printer name to use; it is compared case-sensitively with the installed
        /// printer names.
        /// </summary>
        private string printer_name = null;
        private PrinterSettings printerSettings = null;
        /// <summary>
        /// Created only when the printer is found. Otherwise it stays null, and both print methods
        /// then throw a NullReferenceException on first use.
        /// </summary>
        private PrintJob printJob = null;

        #endregion

        /// <summary>
        /// Configures the printer at once. The bool result of ConfigurarImpresora is discarded, so
        /// a missing printer only shows a warning and the object is still built.
        /// </summary>
        public Logic_Print_Etiquetas(string _printer_name)
        {
            try
            {
                printer_name = _printer_name;
                ConfigurarImpresora();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Returns true when printer_name matches an installed printer. The SDK license is set
        /// first, before any ThermalLabel is created.
        /// </summary>
        private bool ConfigurarImpresora()
        {
            try
            {
                ThermalLabel.LicenseOwner = "YOUR_LICENSE_OWNER";
                ThermalLabel.LicenseKey = "YOUR_LICENSE_KEY";

                printerSettings = new PrinterSettings();
                string installedPrinter;
                bool isPrinterReady = false;

                // Scans every installed printer without stopping at a match. The comparison is
                // exact, so "Label" and "label" count as different names.
                foreach (string printerName in System.Drawing.Printing.PrinterSettings.InstalledPrinters)
                {
                    installedPrinter = printerName;

                    if (installedPrinter == printer_name)
                    {
                        isPrinterReady = true;
                        printerSettings.PrinterName = installedPrinter;
                    }
                }

                if (isPrinterReady)
                {
                    printJob = new PrintJob();
                    printJob.PrinterSettings = printerSettings;
                }
                else
                {
                    // The caption comes from the Title app setting; if that key is absent,
                    // ToString on null throws before the warning appears.
                    MessageBox.Show("Impresora de etiquetas no configurada.", ConfigurationSettings.AppSettings["Title"].ToString(), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                }

                return isPrinterReady;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Prints one label per element, in order, and returns their Ids in the same order. Each
        /// element must implement ILabelTienda, or the foreach cast throws InvalidCastException. If
        /// a print fails, the labels already sent stay printed and the exception propagates without
        /// the Id list.
        /// </summary>
        public List<string> PrintLabelsTienda(List<object> _labelsTienda ,    bool _precio_anterior , bool _precio_anterior_is_precio_actual )
        {
            try
            {
                List<string> idList = new List<string>();

                foreach (ILabelTienda _labelTienda in _labelsTienda) 
                {
                    // The shared PrintJob is reused: each new ThermalLabel replaces the previous
                    // one before Print sends it.
                    printJob.ThermalLabel = CreateLabelTienda(_labelTienda, _precio_anterior, _precio_anterior_is_precio_actual);

                    printJob.Print();

                    idList.Add( _labelTienda.Id);
                }

                return idList;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Single-label variant. An object that does not implement ILabelTienda becomes null
        /// through the as cast and fails when CreateLabelTienda reads its first property.
        /// </summary>
        public string PrintLabelsTienda(object _labelTienda, bool _precio_anterior, bool _precio_anterior_is_precio_actual)
        {
            try
            {
                string id = null;

                printJob.ThermalLabel = CreateLabelTienda(_labelTienda as ILabelTienda, _precio_anterior, _precio_anterior_is_precio_actual);

                printJob.Print();

                id = (_labelTienda as ILabelTienda).Id;
                return id;
            }
            catch (Exception ex)
            {
                throw ex;
            }

        }


        /// <summary>
        /// Positions are in centimetres, measured from a 0.2 cm left offset; font sizes are in
        /// points. Text and barcode fill the left side, and the price block sits at x = 2.6 cm (0.2
        /// + 2.4).
        /// </summary>
        private ThermalLabel CreateLabelTienda(ILabelTienda _labelTienda, bool _precio_anterior, bool _precio_anterior_is_precio_actual)
        {

            try
            {   

                string fontName = "Arial";
                double leftLabelsMargin = 2.8;
                //Creates a new label in centimetres, 3.8 X 2.8 size
                double widthLabels = 3.8; 
                // Height reuses the 2.8 value, giving the 3.8 x 2.8 label.
                double heightLabels = leftLabelsMargin;

                //X Axis increase from left margin
                double xAxis = 0.2;
                double yAxis = 0.0; 

                ThermalLabel thermalLabel = new ThermalLabel(UnitType.Cm, widthLabels, heightLabels);

                //Marca
                GraphicTextItem txtMarca = new GraphicTextItem(xAxis + 0, yAxis + 0.1, _labelTienda.Marca);
                txtMarca.Font.Name = fontName;
                txtMarca.Font.Size = 5f;
                txtMarca.Font.Unit = FontUnit.Point;
                thermalLabel.Items.Add(txtMarca);

                string nameProduct = _labelTienda.Nombre_producto.ToUpper();
                string nameProduct2 = "";

                // Names longer than 21 characters are split: the first 21 characters go on the
                // line at y 0.4 and the rest, whatever its length, on the line at y 0.7. For
                // example, a 30-character name prints as 21 characters plus 9.
                if (nameProduct.Length > 21)
                {
                    nameProduct = _labelTienda.Nombre_producto.Substring(0, 21).ToUpper();
                    nameProduct2 = _labelTienda.Nombre_producto.Substring(21).ToUpper();
                }

                //Descripción
                GraphicTextItem item1 = new GraphicTextItem(xAxis + 0, yAxis + 0.4, nameProduct);

                item1.Font.Name = fontName;
                item1.Font.Size = 8f;
                item1.Font.Unit = FontUnit.Point;


                GraphicTextItem item1_2 = new GraphicTextItem(xAxis + 0, yAxis + 0.7, nameProduct2);

                item1_2.Font.Name = fontName;
                item1_2.Font.Size = 8f;
                item1_2.Font.Unit = FontUnit.Point;
                thermalLabel.Items.Add(item1);// Descripción
                thermalLabel.Items.Add(item1_2);

                string desc = "";

                // Each attribute pair is added only when both concept and value are non-empty, and
                // the concept is cut to its first letter. For example, Talla/M and Color/Rojo give
                // "T: M, C: Rojo".
                if (_labelTienda.Atributo1_concepto != null && _labelTienda.Atributo1_valor != null && _labelTienda.Atributo1_concepto != "" && _labelTienda.Atributo1_valor != "")
                    desc += _labelTienda.Atributo1_concepto.Substring(0, 1) + ": " + _labelTienda.Atributo1_valor;

                if (_labelTienda.Atributo2_concepto != null && _labelTienda.Atributo2_valor != null && _labelTienda.Atributo2_concepto != "" && _labelTienda.Atributo2_valor != "")
                    desc += (desc == "" ? "" : ", ") + _labelTienda.Atributo2_concepto.Substring(0, 1) + ": " + _labelTienda.Atributo2_valor;

                if (_labelTienda.Atributo3_concepto != null && _labelTienda.Atributo3_valor != null && _labelTienda.Atributo3_concepto != "" && _labelTienda.Atributo3_valor != "")
                    desc += (desc == "" ? "" : ", ") + _labelTienda.Atributo3_concepto.Substring(0, 1) + ": " + _labelTienda.Atributo3_valor;

                if (_labelTienda.Atributo4_concepto != null && _labelTienda.Atributo4_valor != null && _labelTienda.Atributo4_concepto != "" && _labelTienda.Atributo4_valor != "")
                    desc += (desc == "" ? "" : ", ") + _labelTienda.Atributo4_concepto.Substring(0, 1) + ": " + _labelTienda.Atributo4_valor;


                // The season is appended after a dash whenever it is not null, e.g. "T: M, C: Rojo
                // - OI".
                if (_labelTienda.Temporada != null)
                {
                    desc += " - " + _labelTienda.Temporada;
                }


                //Descripción de atributos
                GraphicTextItem txtDescAtributos = new GraphicTextItem(xAxis + 0, yAxis + 1.1, desc);

                txtDescAtributos.Font.Name = fontName;
                txtDescAtributos.Font.Size = 6f;
                txtDescAtributos.Font.Unit = FontUnit.Point;
                thermalLabel.Items.Add(txtDescAtributos);

                //Código de barras, 
                BarcodeItem item2 = new BarcodeItem(xAxis + 0, yAxis + 1.5, BarcodeSymbology.Code39, _labelTienda.Sku);

                // The bars are 1 cm high with a bar width of 0.03. No checksum is added, and the
                // readable code is hidden because the SKU is printed as text below.
                item2.BarHeight = 1;
                item2.BarWidth = 0.03;
                item2.AddChecksum = false;
                item2.DisplayCode = false;
                thermalLabel.Items.Add(item2);

                //Info del box codigo de barras
                GraphicTextItem txtInfoBoxCodigoBarras = new GraphicTextItem(xAxis + 0, yAxis + 2.7, _labelTienda.Sku + "  " + _labelTienda.Ref_garleto);

                txtInfoBoxCodigoBarras.Font.Name = fontName;
                txtInfoBoxCodigoBarras.Font.Size = 8f;
                txtInfoBoxCodigoBarras.Font.Unit = FontUnit.Point;
                thermalLabel.Items.Add(txtInfoBoxCodigoBarras);


                // The two-price layout is used only when a previous price exists, the
                // previous-price flag is on and the swap flag is off. It shows "PVP Anterior:"
                // with the old price above a bold "PVP:" with the current one. For example, flags
                // (true, false) with Precio_anterior "19,95" show both prices, while (true, true)
                // falls to the single-price branch.
                if (_labelTienda.Precio_anterior != null && _labelTienda.Precio_anterior != "" && _precio_anterior != false && _precio_anterior_is_precio_actual == false)
                {
                    //PVP Anterior
                    GraphicTextItem txtPcvAnterior = new GraphicTextItem(xAxis + 2.4, yAxis + 1.4, "PVP Anterior:");

                    txtPcvAnterior.Font.Name = fontName;
                    txtPcvAnterior.Font.Size = 5f;
                    txtPcvAnterior.Font.Unit = FontUnit.Point;
                    txtPcvAnterior.Font.Bold = false;


                    GraphicTextItem txtPcvAnterior1 = new GraphicTextItem(xAxis + 2.4, yAxis + 1.6, _labelTienda.Precio_anterior + " €");

                    txtPcvAnterior1.Font.Name = fontName;
                    txtPcvAnterior1.Font.Size = 7f;
                    txtPcvAnterior1.Font.Unit = FontUnit.Point;
                    txtPcvAnterior1.Font.Bold = false;

                    //PVP
                    GraphicTextItem txtPcv = new GraphicTextItem(xAxis + 2.4, yAxis + 2.0, "PVP:");

                    txtPcv.Font.Name = fontName;
                    txtPcv.Font.Size = 6f;
                    txtPcv.Font.Unit = FontUnit.Point;
                    txtPcv.Font.Bold = true;

                    GraphicTextItem txtPcv1 = new GraphicTextItem(xAxis + 2.4, yAxis + 2.2, _labelTienda.Precio_actual + " €");

                    txtPcv1.Font.Name = fontName;
                    txtPcv1.Font.Size = 9f;
                    txtPcv1.Font.Unit = FontUnit.Point;
                    txtPcv1.Font.Bold = true;

                    thermalLabel.Items.Add(txtPcvAnterior);
                    thermalLabel.Items.Add(txtPcvAnterior1);
                    thermalLabel.Items.Add(txtPcv);
                    thermalLabel.Items.Add(txtPcv1);
                }
                else {
                    

                    //PVP
                    GraphicTextItem txtPcv2 = new GraphicTextItem(xAxis + 2.4, yAxis + 1.6, "PVP Actual:");

                    txtPcv2.Font.Name = fontName;
                    txtPcv2.Font.Size = 6f;
                    txtPcv2.Font.Unit = FontUnit.Point;
                    txtPcv2.Font.Bold = true;

                    GraphicTextItem txtPcv3 = null;

                    // When the swap flag is set, the previous price is printed under "PVP
                    // Actual:". For example, with Precio_actual "15,00" and Precio_anterior
                    // "19,95", the label shows "19,95 €".
                    if (_precio_anterior_is_precio_actual == false)
                    {
                        txtPcv3 = new GraphicTextItem(xAxis + 2.4, yAxis + 1.9, _labelTienda.Precio_actual + " €");
                    }
                    else { txtPcv3 = new GraphicTextItem(xAxis + 2.4, yAxis + 1.9, _labelTienda.Precio_anterior + " €"); }

                    txtPcv3.Font.Name = fontName;
                    txtPcv3.Font.Size = 9f;
                    txtPcv3.Font.Unit = FontUnit.Point;
                    txtPcv3.Font.Bold = true;

                    thermalLabel.Items.Add(txtPcv2);
                    thermalLabel.Items.Add(txtPcv3);

                }
                
                


                return thermalLabel;

            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
