/*
 * Data for one price label. Every value, prices included, is a string that is printed as given.
 * Four concept/value attribute pairs and the season build the description line, and Id is what the
 * print methods return.
 */
namespace Print
{
    public interface ILabelTienda
    {
        string Id { get; set; }
        string Nombre_producto{ get; set; }
        string Marca { get; set; }
        string Sku { get; set; }
        string Precio_actual { get; set; }
        string Precio_anterior { get; set; }
        string Ref_garleto { get; set; }
        string Atributo1_valor { get; set; }
        string Atributo1_concepto { get; set; }
        string Atributo2_valor { get; set; }
        string Atributo2_concepto { get; set; }
        string Atributo3_valor { get; set; }
        string Atributo3_concepto { get; set; }
        string Atributo4_valor { get; set; } 
        string Atributo4_concepto { get; set; }
        string Temporada { get; set; }
    }
}
