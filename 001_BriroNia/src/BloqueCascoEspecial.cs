/*
 * Keeps a list of entries, each pairing a block code with its own list of cascos, with at most one
 * entry per block code when entries are added through these methods. Add and AddCasco both find an
 * existing entry or create and append a new one. AddCasco also appends the casco to that entry
 * unless it is already there. ContieneCasco then looks up a block and casco pair.
 */
using System.Collections.Generic;
using System.Linq;

public class BloqueCascoEspecialLista : List<BloqueCascoEspecial>
{
    public BloqueCascoEspecial Add(string bloque)
    {
        BloqueCascoEspecial retorno = null;
        // Drops the first character before matching, so "#B12" is stored as "B12"; an empty string
        // throws here.
        bloque = bloque.Substring(1);
        if (!(this.Where(x => x.BlockCode == bloque).Any()))
        {
            retorno = new BloqueCascoEspecial(bloque,this);
            base.Add(retorno);
        }
        else
        {
            retorno = this.Where(x => x.BlockCode == bloque).FirstOrDefault();
        }
        return retorno;
    }

    /// <summary>
    /// Unlike Add, the block code is used exactly as given, with no character removed.
    /// </summary>
    public BloqueCascoEspecial AddCasco(string bloque, string casco)
    {
        BloqueCascoEspecial retorno = null;
        if (!(this.Where(x => x.BlockCode == bloque).Any()))
        {
            retorno = new BloqueCascoEspecial(bloque, this);
            base.Add(retorno);
        }
        else
        {
            retorno = this.Where(x => x.BlockCode == bloque).FirstOrDefault();
        }

        if (retorno != null)
        {
            // Keeps each casco unique within its block, so a repeated call adds nothing.
            if (!(retorno.Cascos.Contains(casco)))
            {
                retorno.Cascos.Add(casco);
            }
        }
        
        return retorno;
    }

    /// <summary>
    /// Gives false when the block code is unknown; matching is exact, so pass codes without the
    /// character Add strips.
    /// </summary>
    public bool ContieneCasco(string bloque,string casco)
    {
        bool retorno = false;
        BloqueCascoEspecial bce = this.Where(x => x.BlockCode == bloque).FirstOrDefault();
        if (bce != null)
        {
            retorno = bce.Cascos.Contains(casco);
        }
        return retorno;
    }

}

public class BloqueCascoEspecial
{
    private BloqueCascoEspecialLista _Parent;

    private string _BlockCode;

    private List<string> _Cascos;

    public BloqueCascoEspecial(string blockCode, BloqueCascoEspecialLista parent)
    {
        _Parent = parent;
        _BlockCode = blockCode;
        _Cascos = new List<string>(); 
    }
    public string BlockCode
    {
        get { return _BlockCode; }
        set { _BlockCode = value; }
    }

    public List<string> Cascos
    {
        get { return _Cascos; }
        set { _Cascos = value; }
    }

}
