using System;
using System.Data;
using System.Linq;
using CapaDatos;
using Xunit;

// Each test runs the library's own methods against the stand-in and the procedures of
// db/60_inmuebles.sql; names carry a fresh suffix so runs on the same database do not collide.
public class InmueblesTests
{
    const string Insertado = "OK se inserto correctamente";
    readonly string sufijo = Guid.NewGuid().ToString("N").Substring(0, 8);

    static int IdDe(DataTable t, string colDes, string des, string colId) =>
        t.Rows.Cast<DataRow>().Where(r => (string)r[colDes] == des).Select(r => Convert.ToInt32(r[colId])).Single();

    static int NuevoCliente(string nombre)
    {
        var c = new ClienteCD { nombre = nombre, Ruc = "20100000001", IdZona = 1, IdDocumento = 2, usuario = "test" };
        Assert.Equal(Insertado, c.ClienteInsertarCD(c));
        return IdDe(c.ClienteListarCD(), "nombre", nombre, "IdCliente");
    }

    [Fact]
    public void Cliente_se_inserta_actualiza_y_elimina()
    {
        int id = NuevoCliente("Cliente " + sufijo);
        var c = new ClienteCD { IdCliente = id, nombre = "Cliente B " + sufijo, Ruc = "20100000002", IdZona = 2 };
        Assert.Equal("OK se actualzo  correctamente", c.ClienteActualizarCD(c));
        DataRow fila = c.ClienteListarCD().Rows.Cast<DataRow>().Single(r => Convert.ToInt32(r["IdCliente"]) == id);
        Assert.Equal("Miraflores", fila["Zona"]);
        Assert.Equal("OK se elimino  correctamente", c.ClienteEliminarCD(id));
    }

    [Fact]
    public void Edificio_se_inserta_con_sus_pisos_y_caracteristicas()
    {
        var ed = new EdificioCD { Descripcion = "Torre " + sufijo, NumeroPisos = 2, Costo = 1500.5m, IdEstadoOperacion = 1 };
        ed.IdLugar = int.Parse(ed.LugarNombreIdCD("San Isidro"));
        Assert.Equal(Insertado, ed.EdificioInsertarCD(ed, "1,3"));
        DataTable lista = ed.EdificioListarCD();
        int id = IdDe(lista, "Descripcion", ed.Descripcion, "IdEdificio");
        Assert.Equal(1500.5m, lista.Rows.Cast<DataRow>().Single(r => (int)r["IdEdificio"] == id)["Costo"]);
        Assert.Equal(2, ed.EdificioPisoListarCD(id).Rows.Count);
        Assert.Equal(new[] { "Ascensor", "Vigilancia" },
            ed.EdificioParametrosListarCD(id).Rows.Cast<DataRow>().Select(r => (string)r["Descripcion"]));
    }

    [Fact]
    public void Oficina_se_inserta_en_un_piso_y_se_actualiza()
    {
        var ed = new EdificioCD { Descripcion = "Torre O " + sufijo, NumeroPisos = 1, IdLugar = 1 };
        Assert.Equal(Insertado, ed.EdificioInsertarCD(ed, ""));
        int idPiso = Convert.ToInt32(ed.EdificioPisoListarCD(IdDe(ed.EdificioListarCD(), "Descripcion", ed.Descripcion, "IdEdificio")).Rows[0]["IdPiso"]);
        var of = new OficinaCD { IdPiso = idPiso, descripcion = "Of 101", metraje = 45.5m, Costo = 900m, MesesMinimosAlquiler = 12 };
        Assert.Equal(Insertado, of.OficinaInsertarCD(of));
        of.IdPisoOficina = IdDe(of.OficinaListarCD(idPiso), "descripcion", "Of 101", "IdPisoOficina");
        of.Costo = 950m;
        Assert.Equal("OK se actualzo  correctamente", of.OficinaActualizarCD(of));
        DataRow fila = of.OficinaListarCD(idPiso).Rows[0];
        Assert.Equal(950m, fila["Costo"]);
        Assert.Equal(45.5m, fila["metraje"]);
        Assert.Equal(12, Convert.ToInt32(fila["MesesMinimosAlquiler"]));
    }

    [Fact]
    public void Local_se_inserta_con_rubro()
    {
        var lo = new LocalComercialCD { descripcion = "Tienda " + sufijo, metraje = 30, costo = 500m, IdTipoVia = 1, IdLugar = 4, IdTipoLocal = 1 };
        Assert.Equal(Insertado, lo.LocalInsertarCD(lo));
        DataTable lista = lo.LocalListarCD();
        int id = IdDe(lista, "descripcion", lo.descripcion, "IdLocal");
        Assert.Equal("Avenida", lista.Rows.Cast<DataRow>().Single(r => (int)r["IdLocal"] == id)["TipoVia"]);
        Assert.Equal(Insertado, lo.LocalRubroInsertarCD(id, 2));
        Assert.Equal("Ropa", lo.LocalRubroListarCD(id).Rows[0]["Descripcion"]);
    }

    [Fact]
    public void Terreno_se_inserta_con_parametro()
    {
        var te = new TerrenoCD { descripcion = "Lote " + sufijo, metraje = 200, costo = 30000m, IdLugar = 4, IdTipoTerreno = 1 };
        Assert.Equal(Insertado, te.TerrenoInsertarCD(te));
        int id = IdDe(te.TerrenoListarCD(), "descripcion", te.descripcion, "IdTerreno");
        Assert.Equal(Insertado, te.TerrenoParametroInsertarCD(id, 10, 1m, 250.75m));
        DataRow par = te.TerrenoParametroListarCD(id).Rows[0];
        Assert.Equal("Agua", par["Descripcion"]);
        Assert.Equal(250.75m, par["costo"]);
    }

    [Fact]
    public void Operacion_de_alquiler_se_inserta_para_un_cliente()
    {
        var op = new OperqacionCD { IdCliente = NuevoCliente("Inquilino " + sufijo), IdTipo = 2,
            Fecha = new DateTime(2024, 1, 1), FechaFin = new DateTime(2024, 12, 31) };
        Assert.Equal(Insertado, op.OperacionInsertarCD(op));
    }

    [Fact]
    public void Eliminar_un_id_que_no_existe_devuelve_el_mensaje_de_fallo()
    {
        Assert.Equal("No se elimino de forma correcta", new TerrenoCD().TerrenoEliminarCD(-1));
    }
}
