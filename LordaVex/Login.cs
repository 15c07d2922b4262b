using System;
using System.Web;
using LordaVex.DAL.OLEDB;
using Microsoft.VisualBasic;

namespace LordaVex
{
    /// <summary>The signed-in employee.</summary>
    public class Login
    {
        /// <summary>The number in Session["NumeroEmpregado"], 0 when nobody has signed in.</summary>
        public long NumeroEmpregado
        {
            get
            {
                object numero = HttpContext.Current != null && HttpContext.Current.Session != null ? HttpContext.Current.Session["NumeroEmpregado"] : null;
                return (long)Conversion.Val(Convert.ToString(numero));
            }
        }
    }

    /// <summary>The signed-in employee's rights: table Permissoes (NumeroEmpregado, Opcao, Accao) and Utilizadores (NumeroEmpregado, Administrador, Pessoal).</summary>
    public class Permissoes
    {
        readonly Login login = new Login();

        /// <summary>Nonzero when the signed-in employee holds right accao on option opcao.</summary>
        public int VerificaPermissao(int opcao, string accao)
        {
            return (int)Conversion.Val(Convert.ToString(LigacaoFastOLEDB.FastExecScalar("Select Count(*) From Permissoes Where Permissoes.NumeroEmpregado=? And Permissoes.Opcao=? And Permissoes.Accao=?", login.NumeroEmpregado, opcao, accao)));
        }

        bool Utilizador(string campo)
        {
            return Conversion.Val(Convert.ToString(LigacaoFastOLEDB.FastExecScalar("Select Utilizadores." + campo + " From Utilizadores Where Utilizadores.NumeroEmpregado=?", login.NumeroEmpregado))) != 0;
        }

        /// <summary>True when the signed-in employee may see only their own records.</summary>
        public bool Pessoal { get { return Utilizador("Pessoal"); } }

        /// <summary>True for an administrator.</summary>
        public bool utilizadorAdministrador() { return Utilizador("Administrador"); }
    }
}
