/*
 * Holds the connection string named CADCON from the application config, read once when the class
 * is first used.
 */
using System;
using System.Configuration;
using System.Data.SqlClient;

namespace CapaDatos
{
    public class Conexion
    {
        public Conexion() {
            
        }

        public static String cn = ConfigurationManager.ConnectionStrings["CADCON"].ConnectionString;


      
    }
}
