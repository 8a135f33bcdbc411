// Stand-in for the CAD host's SDK: a catalogue held in memory as tables of clusters of lines.
//
// The catalogue file is this stand-in's own plain text (UTF-8), one record a line, fields split
// by tabs; blank lines and lines starting with '#' are skipped:
//   key<TAB>k                         the file opens only with FileLoad(file, "k")
//   info<TAB>InfoId<TAB>value         catalogue information (CATALOG_NAME, eCId_DfLanguage, ...)
//   table<TAB>TableId<TAB>n<TAB>c     starts a table; n and c: the columns searched by name and by code
//   titles<TAB>t0<TAB>t1...           column titles of the current table
//   cluster                           starts a new cluster of the current table (the first row
//                                     of a table without one opens cluster 0)
//   row<TAB>c0<TAB>c1...              a line of the current cluster ("\n" in a cell: a line break)
//   resource<TAB>name                 a row of the Resources table; the text follows up to a
//                                     line holding only "end"
//   dico<TAB>key<TAB>LANG=text...     a dictionary entry and its texts by language
// Addressing as the host does it: rank is a cluster, -1 the whole table with the line then
// counted from its start; columns count from 0.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace KD.SDK
{
    public class Catalog
    {
        private class Tabla
        {
            public int ColumnaNombre;
            public int ColumnaCodigo;
            public List<string> Titulos = new List<string>();
            public List<List<List<string>>> Clusters = new List<List<List<string>>>();
            public int LineaActiva = -1;
        }

        private class EntradaDico
        {
            public string Clave;
            public Dictionary<string, string> Textos = new Dictionary<string, string>();
        }

        private readonly Dictionary<int, Tabla> _Tablas = new Dictionary<int, Tabla>();
        private readonly Dictionary<string, string> _Info = new Dictionary<string, string>();
        private readonly Dictionary<string, string> _Recursos = new Dictionary<string, string>();
        private readonly List<EntradaDico> _Dico = new List<EntradaDico>();
        private string _Clave = "";
        private string _Fichero;

        #region Fichero
        /// <summary>
        /// Loads the file; the session also keeps a copy of each catalogue loaded into the
        /// host's Catalog, so that objects of the scene find theirs.
        /// </summary>
        public bool FileLoad(string file, string key)
        {
            if (!Carga(file, key))
                return false;
            if (this == Appli.Sesion.Catalog)
            {
                var copia = new Catalog();
                copia.Carga(file, key);
                Appli.Sesion.Catalogos[_Fichero] = copia;
            }
            return true;
        }

        private bool Carga(string file, string key)
        {
            Limpia();
            if (!File.Exists(file))
                return false;
            Tabla tabla = null;
            string[] lineas = File.ReadAllLines(file, Encoding.UTF8);
            for (int i = 0; i < lineas.Length; i++)
            {
                if (lineas[i].Trim().Length == 0 || lineas[i].StartsWith("#"))
                    continue;
                string[] campos = lineas[i].Split('\t');
                switch (campos[0])
                {
                    case "key":
                        _Clave = campos[1];
                        if (_Clave != (key ?? ""))
                        {
                            Limpia();
                            return false;
                        }
                        break;
                    case "info":
                        _Info[campos[1]] = campos[2];
                        break;
                    case "table":
                        tabla = TablaDe((CatalogEnum.TableId)Enum.Parse(typeof(CatalogEnum.TableId), campos[1]));
                        tabla.ColumnaNombre = int.Parse(campos[2]);
                        tabla.ColumnaCodigo = int.Parse(campos[3]);
                        break;
                    case "titles":
                        tabla.Titulos = campos.Skip(1).ToList();
                        break;
                    case "cluster":
                        tabla.Clusters.Add(new List<List<string>>());
                        break;
                    case "row":
                        if (tabla.Clusters.Count == 0)
                            tabla.Clusters.Add(new List<List<string>>());
                        tabla.Clusters.Last().Add(campos.Skip(1).Select(c => c.Replace("\\n", "\n")).ToList());
                        break;
                    case "resource":
                        var texto = new StringBuilder();
                        while (++i < lineas.Length && lineas[i] != "end")
                            texto.Append(lineas[i]).Append("\n");
                        AnadeRecurso(campos[1], texto.ToString());
                        break;
                    case "dico":
                        var entrada = new EntradaDico { Clave = campos[1] };
                        foreach (string texto2 in campos.Skip(2))
                        {
                            int igual = texto2.IndexOf('=');
                            entrada.Textos[texto2.Substring(0, igual)] = texto2.Substring(igual + 1);
                        }
                        _Dico.Add(entrada);
                        break;
                }
            }
            _Fichero = Path.GetFullPath(file);
            return true;
        }

        public bool FileSave(string file)
        {
            try
            {
                var sb = new StringBuilder();
                if (!string.IsNullOrEmpty(_Clave))
                    sb.Append("key\t").Append(_Clave).Append('\n');
                foreach (var info in _Info)
                    sb.Append("info\t").Append(info.Key).Append('\t').Append(info.Value).Append('\n');
                foreach (var par in _Tablas.Where(x => x.Key != (int)CatalogEnum.TableId.Resources))
                {
                    sb.AppendFormat("table\t{0}\t{1}\t{2}\n", (CatalogEnum.TableId)par.Key, par.Value.ColumnaNombre, par.Value.ColumnaCodigo);
                    if (par.Value.Titulos.Count > 0)
                        sb.Append("titles\t").Append(string.Join("\t", par.Value.Titulos)).Append('\n');
                    foreach (var cluster in par.Value.Clusters)
                    {
                        sb.Append("cluster\n");
                        foreach (var linea in cluster)
                            sb.Append("row\t").Append(string.Join("\t", linea.Select(c => c.Replace("\n", "\\n")))).Append('\n');
                    }
                }
                foreach (var recurso in _Recursos)
                    sb.Append("resource\t").Append(recurso.Key).Append('\n').Append(recurso.Value).Append("end\n");
                foreach (var entrada in _Dico)
                    sb.Append("dico\t").Append(entrada.Clave).Append(string.Concat(entrada.Textos.Select(t => "\t" + t.Key + "=" + t.Value))).Append('\n');
                File.WriteAllText(file, sb.ToString(), new UTF8Encoding(false));
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public bool IsLoaded()
        {
            return _Fichero != null;
        }

        public string GetInfo(CatalogEnum.InfoId id)
        {
            string valor;
            if (_Info.TryGetValue(id.ToString(), out valor))
                return valor;
            switch (id)
            {
                case CatalogEnum.InfoId.CATALOG_PATH:
                case CatalogEnum.InfoId.eCId_File:
                    return _Fichero ?? "";
                case CatalogEnum.InfoId.nonAppFileName:
                    return _Fichero == null ? "" : Path.GetFileName(_Fichero);
                case CatalogEnum.InfoId.CATALOG_NAME:
                    return _Fichero == null ? "" : Path.GetFileNameWithoutExtension(_Fichero);
                case CatalogEnum.InfoId.info_temporary_directory:
                    return Path.GetTempPath();
            }
            return "";
        }

        /// <summary>
        /// Writes the resource of that line of the Resources table to a file.
        /// </summary>
        public bool FileExportResource(int line, string file)
        {
            string nombre = TableGetLineInfo(CatalogEnum.TableId.Resources, -1, line, 0);
            return ExportaRecurso(nombre, file);
        }

        internal bool ExportaRecurso(string nombre, string file)
        {
            string texto;
            if (!_Recursos.TryGetValue(nombre, out texto))
                return false;
            File.WriteAllText(file, texto);
            return true;
        }

        internal bool Contiene(string referencia)
        {
            return TableGetLineRankFromName(CatalogEnum.TableId.Article, -1, 0, referencia) >= 0
                || TableGetLineRankFromName(CatalogEnum.TableId.Block, -1, 0, referencia) >= 0;
        }

        private void AnadeRecurso(string nombre, string texto)
        {
            _Recursos[nombre] = texto;
            Tabla tabla = TablaDe(CatalogEnum.TableId.Resources);
            if (tabla.Clusters.Count == 0)
                tabla.Clusters.Add(new List<List<string>>());
            tabla.Clusters[0].Add(new List<string> { nombre });
        }

        private void Limpia()
        {
            _Tablas.Clear();
            _Info.Clear();
            _Recursos.Clear();
            _Dico.Clear();
            _Clave = "";
            _Fichero = null;
        }
        #endregion

        #region Tablas
        private Tabla TablaDe(CatalogEnum.TableId id)
        {
            Tabla tabla;
            if (!_Tablas.TryGetValue((int)id, out tabla))
            {
                tabla = new Tabla();
                _Tablas[(int)id] = tabla;
            }
            return tabla;
        }

        /// <summary>
        /// The lines of a cluster, or of the whole table for a negative rank; null for a cluster
        /// that does not exist.
        /// </summary>
        private List<List<string>> Lineas(Tabla tabla, int rank)
        {
            if (rank < 0)
                return tabla.Clusters.SelectMany(c => c).ToList();
            return rank < tabla.Clusters.Count ? tabla.Clusters[rank] : null;
        }

        private List<string> Linea(CatalogEnum.TableId id, int rank, int line)
        {
            var lineas = Lineas(TablaDe(id), rank);
            return lineas != null && line >= 0 && line < lineas.Count ? lineas[line] : null;
        }

        public int TableGetLinesNb(CatalogEnum.TableId id, int rank = -1)
        {
            var lineas = Lineas(TablaDe(id), rank);
            return lineas == null ? 0 : lineas.Count;
        }

        public string TableGetLineInfo(CatalogEnum.TableId id, int rank, int line, int column)
        {
            var linea = Linea(id, rank, line);
            return linea != null && column >= 0 && column < linea.Count ? linea[column] : "";
        }

        public bool TableSetLineInfo(CatalogEnum.TableId id, int rank, int line, int column, string value)
        {
            var linea = Linea(id, rank, line);
            if (linea == null || column < 0)
                return false;
            while (linea.Count <= column)
                linea.Add("");
            linea[column] = value ?? "";
            return true;
        }

        public string TableGetLine(CatalogEnum.TableId id, int rank, int line)
        {
            var linea = Linea(id, rank, line);
            return linea == null ? "" : string.Join("\t", linea);
        }

        public string TableGetColumnTitle(CatalogEnum.TableId id, int rank, int line, int columnsNb, int column)
        {
            var titulos = TablaDe(id).Titulos;
            return column >= 0 && column < titulos.Count ? titulos[column] : "";
        }

        public int TableGetLineRankFromName(CatalogEnum.TableId id, int rank, int line, string value, bool backScan = false)
        {
            return Busca(id, rank, line, value, backScan, TablaDe(id).ColumnaNombre);
        }

        public int TableGetLineRankFromCode(CatalogEnum.TableId id, int rank, int line, string value, bool backScan = false)
        {
            return Busca(id, rank, line, value, backScan, TablaDe(id).ColumnaCodigo);
        }

        /// <summary>
        /// Searches the lines from line onwards (backwards with backScan) for the value in the
        /// column; the line found becomes the table's active line.
        /// </summary>
        private int Busca(CatalogEnum.TableId id, int rank, int line, string value, bool backScan, int columna)
        {
            Tabla tabla = TablaDe(id);
            var lineas = Lineas(tabla, rank) ?? new List<List<string>>();
            int inicio = Math.Max(line, 0);
            for (int i = backScan ? lineas.Count - 1 : inicio; backScan ? i >= inicio : i < lineas.Count; i += backScan ? -1 : 1)
            {
                if (columna < lineas[i].Count && lineas[i][columna] == value)
                {
                    tabla.LineaActiva = rank < 0 ? i : TableGetFirstLineRankFromClusterRank(id, rank) + i;
                    return i;
                }
            }
            return -1;
        }

        public int TableGetActiveLineRank(CatalogEnum.TableId id)
        {
            return TablaDe(id).LineaActiva;
        }

        public int TableGetClusterRankFromLineRank(CatalogEnum.TableId id, int line)
        {
            var clusters = TablaDe(id).Clusters;
            for (int c = 0; c < clusters.Count && line >= 0; c++)
            {
                if (line < clusters[c].Count)
                    return c;
                line -= clusters[c].Count;
            }
            return -1;
        }

        public int TableGetFirstLineRankFromClusterRank(CatalogEnum.TableId id, int rank)
        {
            var clusters = TablaDe(id).Clusters;
            if (rank < 0 || rank >= clusters.Count)
                return -1;
            return clusters.Take(rank).Sum(c => c.Count);
        }

        /// <summary>
        /// Adds empty lines at the end of the cluster (of the last cluster for a negative rank,
        /// creating the clusters up to rank); returns the rank of the first new line.
        /// </summary>
        public int TableAddLines(CatalogEnum.TableId id, int rank, int linesNb)
        {
            var clusters = TablaDe(id).Clusters;
            while (clusters.Count <= Math.Max(rank, 0))
                clusters.Add(new List<List<string>>());
            var cluster = rank < 0 ? clusters.Last() : clusters[rank];
            int primera = rank < 0 ? TableGetLinesNb(id) : cluster.Count;
            SiguenLasPrimitivas(id, rank, primera, linesNb);
            for (int i = 0; i < linesNb; i++)
                cluster.Add(new List<string>());
            return primera;
        }

        /// <summary>
        /// Inserts empty lines before the line; returns that line's rank, or -1 when it does not exist.
        /// </summary>
        public int TableInsertLines(CatalogEnum.TableId id, int rank, int line, int linesNb)
        {
            List<List<string>> cluster;
            int posicion;
            if (!Situa(id, rank, line, out cluster, out posicion))
                return -1;
            SiguenLasPrimitivas(id, rank, line, linesNb);
            for (int i = 0; i < linesNb; i++)
                cluster.Insert(posicion, new List<string>());
            return line;
        }

        /// <summary>
        /// Deletes up to linesNb lines from the line on, within its cluster; returns how many went.
        /// </summary>
        public int TableDeleteLines(CatalogEnum.TableId id, int rank, int line, int linesNb)
        {
            List<List<string>> cluster;
            int posicion;
            if (!Situa(id, rank, line, out cluster, out posicion))
                return 0;
            int borradas = Math.Min(linesNb, cluster.Count - posicion);
            SiguenLasPrimitivas(id, rank, line, -borradas);
            cluster.RemoveRange(posicion, borradas);
            return borradas;
        }

        /// <summary>
        /// The primitives of a 3D entity are the cluster of the 3D codes at the entity's line, and
        /// the host keeps them in step: lines inserted in (negative: deleted from) the 3D entities
        /// insert (delete) their clusters.
        /// </summary>
        private void SiguenLasPrimitivas(CatalogEnum.TableId id, int rank, int line, int lineasNb)
        {
            if (id != CatalogEnum.TableId.TableIdEntity3d)
                return;
            int linea = rank < 0 ? line : TableGetFirstLineRankFromClusterRank(id, rank) + line;
            var clusters = TablaDe(CatalogEnum.TableId.T_3DCODES).Clusters;
            if (linea > clusters.Count)
                return;
            if (lineasNb > 0)
                clusters.InsertRange(linea, Enumerable.Range(0, lineasNb).Select(x => new List<List<string>>()));
            else
                clusters.RemoveRange(linea, Math.Min(-lineasNb, clusters.Count - linea));
        }

        private bool Situa(CatalogEnum.TableId id, int rank, int line, out List<List<string>> cluster, out int posicion)
        {
            cluster = null;
            posicion = line;
            if (rank < 0)
            {
                rank = TableGetClusterRankFromLineRank(id, line);
                posicion = line - TableGetFirstLineRankFromClusterRank(id, rank);
            }
            var clusters = TablaDe(id).Clusters;
            if (rank < 0 || rank >= clusters.Count || posicion < 0 || posicion >= clusters[rank].Count)
                return false;
            cluster = clusters[rank];
            return true;
        }
        #endregion

        #region Diccionario
        public int DicoGetLinesNb()
        {
            return _Dico.Count;
        }

        public string DicoGetStringFromKey(string key, string language)
        {
            var entrada = _Dico.FirstOrDefault(x => x.Clave == key);
            string texto;
            return entrada != null && entrada.Textos.TryGetValue(language ?? "", out texto) ? texto : "";
        }

        public bool DicoSetStringFromKey(string key, string language, string value)
        {
            var entrada = _Dico.FirstOrDefault(x => x.Clave == key);
            if (entrada == null)
                return false;
            entrada.Textos[language] = value;
            return true;
        }

        public string DicoGetStringFromLineRank(int line, string language)
        {
            string texto;
            return line >= 0 && line < _Dico.Count && _Dico[line].Textos.TryGetValue(language ?? "", out texto) ? texto : "";
        }

        public bool DicoSetStringFromLineRank(int line, string language, string value)
        {
            if (line < 0 || line >= _Dico.Count)
                return false;
            _Dico[line].Textos[language] = value;
            return true;
        }

        /// <summary>
        /// The dictionary's changes are already in memory; FileSave writes them.
        /// </summary>
        public bool DicoUpdate()
        {
            return IsLoaded();
        }

        internal string TextoDeClave(string key, string language)
        {
            string texto = DicoGetStringFromKey(key, language);
            return texto == "" ? key : texto;
        }
        #endregion
    }
}
