/*
 * Runs the data-layer classes end to end against a live database, carrying each new row's id into
 * the next step. The building id comes from the building listing, the floor id from the floor
 * listing and the office id from the office listing; the insert calls' return values are only
 * printed. Imprimir prints the chosen columns of each returned DataTable, or an error line when a
 * listing gives null.
 */
using System;
using System.Data;
using System.Linq;
using CapaDatos;

// Creates a customer, a building with its floors and an office on the first floor, lists them,
// updates the office and deletes it. Needs the database: bash scripts/db.sh start.
static class Program
{
    static int Main()
    {
        var cli = new ClienteCD
        {
            nombre = "Comercial Andina SAC", Ruc = "20123456789", IdZona = 3, IdDocumento = 2,
            telefono = "014445555", direccion = "Av. Arequipa", numero = "1200", mail = "ventas@andina.pe",
            IdGiroComercial = 1, IdTipoEmpresa = 2, celular = "987654321", contacto = "Ana Rojas",
            contactoCargo = "Gerente", observacion = "", usuario = "ejemplo"
        };
        Console.WriteLine("ClienteInsertarCD: " + cli.ClienteInsertarCD(cli));
        Imprimir("Clientes", cli.ClienteListarCD(), "IdCliente", "nombre", "Ruc", "Zona", "TipoDocumento");

        var ed = new EdificioCD
        {
            Descripcion = "Torre Ejemplo", NumeroPisos = 3, Costo = 2500000m,
            IdEstadoOperacion = 1, RutaFoto1 = "torre1.jpg", RutaFoto2 = "torre2.jpg",
            direccion = "Av. Larco", numero = "500", propietario = "Inversiones Lima"
        };
        // The place id comes back as text. int.Parse throws unless that text is a whole number,
        // which stops the run before the building is inserted.
        ed.IdLugar = int.Parse(ed.LugarNombreIdCD("Miraflores"));
        Console.WriteLine("EdificioInsertarCD: " + ed.EdificioInsertarCD(ed, "1,3"));
        DataTable edificios = ed.EdificioListarCD();
        Imprimir("Edificios", edificios, "IdEdificio", "Descripcion", "NumeroPisos", "Lugar", "Costo");
        // Among buildings whose Descripcion equals this one, the highest IdEdificio is taken, so
        // repeated runs resolve to the latest row only if ids increase. Max throws
        // InvalidOperationException when no row matches, for example when the insert failed.
        int idEdificio = edificios.Rows.Cast<DataRow>()
            .Where(r => (string)r["Descripcion"] == ed.Descripcion).Max(r => Convert.ToInt32(r["IdEdificio"]));
        Imprimir("Caracteristicas", ed.EdificioParametrosListarCD(idEdificio), "IdParametro", "Descripcion");
        DataTable pisos = ed.EdificioPisoListarCD(idEdificio);
        Imprimir("Pisos", pisos, "IdPiso", "NumeroPiso", "Descripcion");
        // The first floor in listing order is used; with no floors listed, Rows[0] throws
        // IndexOutOfRangeException.
        int idPiso = Convert.ToInt32(pisos.Rows[0]["IdPiso"]);

        var of = new OficinaCD
        {
            IdPiso = idPiso, descripcion = "Oficina 101", metraje = 45.5m, Costo = 1800m,
            RutaFoto1 = "of101.jpg", RutaFoto2 = "", propietario = "Inversiones Lima",
            MesesMinimosAlquiler = 12, CostoMantenimiento = 150m
        };
        Console.WriteLine("OficinaInsertarCD: " + of.OficinaInsertarCD(of));
        DataTable oficinas = of.OficinaListarCD(idPiso);
        Imprimir("Oficinas del piso", oficinas, "IdPisoOficina", "descripcion", "metraje", "Costo", "MesesMinimosAlquiler");

        // The first office listed on the floor is taken, which is the new office when it is the
        // only one there.
        of.IdPisoOficina = Convert.ToInt32(oficinas.Rows[0]["IdPisoOficina"]);
        // Only Costo changes; every other field keeps the value used for the insert, so the update
        // call sends the same data apart from the cost.
        of.Costo = 1650m;
        Console.WriteLine("OficinaActualizarCD: " + of.OficinaActualizarCD(of));
        Imprimir("Oficinas del piso", of.OficinaListarCD(idPiso), "IdPisoOficina", "descripcion", "Costo");

        Console.WriteLine("OficinaEliminarCD: " + of.OficinaEliminarCD(of.IdPisoOficina));
        // After a successful delete of the floor's only office this prints 0.
        Console.WriteLine("Oficinas que quedan en el piso: " + of.OficinaListarCD(idPiso).Rows.Count);
        return 0;
    }

    static void Imprimir(string titulo, DataTable tabla, params string[] columnas)
    {
        // A null table is reported and skipped, so one failed listing does not stop the run.
        if (tabla == null) { Console.WriteLine(titulo + ": error al leer"); return; }
        Console.WriteLine(titulo + " (" + tabla.Rows.Count + "):");
        foreach (DataRow r in tabla.Rows)
            Console.WriteLine("  " + string.Join(" | ", columnas.Select(c => c + "=" + r[c])));
    }
}
