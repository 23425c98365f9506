using System;
using System.Collections;
using System.ComponentModel;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
    /// <summary>The property manager of a document; the values of a project are read into it too (DB_ReadPropVals).</summary>
    public class ProjectPropMan : PropMan
    {
        public ProjectPropMan()
        {
        }

        public ProjectPropMan(ref PropsDict pd) : base(ref pd)
        {
        }

        /// <summary>The project whose values were read last (0: none).</summary>
        public int ID_Prj { get; set; }
    }

    /// <summary>A project of the catalogue: its state, its file and its property values.</summary>
    public class Project : I_Project
    {
        public int Id_prj { get; set; }
        public string GUID { get; set; }
        public string Name { get; set; }
        public PROJECT_STATE State { get; set; }
        public string Filename { get; set; }
        public PropMan ProjectPropVals { get; } = new PropMan();

        I_PropMan I_Project.Properties
        {
            get { return ProjectPropVals; }
        }
    }

    /// <summary>Projects by ID, as a report source.</summary>
    public class ProjDict : Component, I_Reportable_NEW
    {
        protected Hashtable PrjByID = new Hashtable();

        public object Data
        {
            get { return PrjByID.Values; }
        }

        public event EventHandler DataChange;
    }
}
