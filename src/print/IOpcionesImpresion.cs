/*
 * The implementer receives both price flags; returning false makes the options dialog cancel.
 */
namespace Print
{
    public interface IOpcionesImpresion
    {
        bool SetOpcionesImpresion(bool _precio_anterior, bool _precio_anterior_is_precio_actual);
    }
}
