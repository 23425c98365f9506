/*
 * Pages through documents selected by a database filter, holding one page at a time in an inner
 * document array. Changing the filter, or calling DB_LoadWithFilter, drops earlier temp tables,
 * has DBDoc build a filtered temp table and then a sorted one, and opens StartPage. Setting Page
 * works out a row offset and row count from the page number, the sort and the direction, loads
 * that slice through pg_LoadPage, hands its per-page temp table to AfterPageLoaded and then drops
 * it. Changes in the inner array and every page load are raised as DataChange, together with
 * PageChanged and the first- and last-page events.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace AlleVia.SMAP.Document
{
	public class Pager : Component, Base.I_Pager, Base.I_Reportable_NEW, Base.I_Filtrable, Base.I_DocEnumerable, IEnumerable, Base.I_EventMemory
	{
		#region  Attributes 
		private bool Loaded = false;

		/// <summary>
		/// Names of the database temp tables built for the current filter and its sorted result;
		/// deleteTempTbls drops them on clear and on Dispose.
		/// </summary>
		private string _TempTableFilter = "";
		private string _TempTableSort = "";

		private bool _PageLoaded = false;
		/// <summary>
		/// While true, Count may take a nonzero value; otherwise the Count setter throws for
		/// anything but 0.
		/// </summary>
		private bool _DuringLoad = false;
		private bool _is_disposed = false;

        private MultiDocArray _M_Data;

		#endregion
		#region  Members 
		protected int m_Count;
		protected int m_Page;
		protected int m_PageCount;

        /// <summary>
        /// Requested first page after a reload; the StartPage getter clamps it to PageCount.
        /// </summary>
        private int m_StartPage = 1;

        private Base.DBFilter m_Filter;

        private Base.DOCATTRIB m_SortDocAtt = Base.DOCATTRIB.Doc_nothing;
		private Base.PagerSortIDInfo m_SortIDP = null;
		
		protected int m_DocPerPage = 100;
		protected Base.PagerSortType m_PagerType;//not implemented jet
		private bool m_SortOrderAsc;
		#endregion
		
		#region constructor
		public Pager()
		{
			_TempTableFilter = "";
			_TempTableSort = "";
			m_SortDocAtt = Base.DOCATTRIB.Doc_nothing;
			m_SortIDP = null;
			_PageLoaded = false;
			_DuringLoad = false;
            // Assigned through the m_Data property so that the new array's DataChange is hooked up
            // at once.
            m_Data = CreateInnerArray();
        }

        /// <summary>
        /// Called from the constructor, so an override runs before the body of a derived
        /// constructor.
        /// </summary>
        public virtual MultiDocArray CreateInnerArray() {
            return new MultiDocArray(true);
        }

		#endregion
		#region  Functions 
		/// <summary>
		/// Turns the filter into a temp table name; an empty result stops onFilterChanged before
		/// any page is loaded.
		/// </summary>
		protected virtual string GetMaintempTable()
		{
			return Base.DB.DBDoc.ProcessFilter(Filter);
		}
		
		//after the every load of page
		protected virtual void AfterPageLoaded(string proptemptable)
		{
		}
		
		/// <summary>
		/// Drops the filter and sort temp tables before the component is disposed.
		/// </summary>
		protected override void Dispose(bool b)
		{
			deleteTempTbls();
			_is_disposed = true;
			base.Dispose(b);
		}
		
		#endregion
		#region EVENTS
		public event Base.OnFirstPageEventHandler OnFirstPage;
		public event Base.OnLastPageEventHandler OnLastPage;
		public event Base.PageChangedEventHandler PageChanged;

		#endregion
		#region  Other Props 

        /// <summary>
        /// The setter moves the DataChange subscription from the old array to the new one, so only
        /// the current array's changes are re-raised.
        /// </summary>
        protected MultiDocArray m_Data {
            get { return _M_Data; }
            set {
                if ((_M_Data != null))
                {
                    _M_Data.DataChange -= new EventHandler(OnInnerDataChange);
                }
                _M_Data = value;
                if ((_M_Data != null))
                {
                    _M_Data.DataChange += new EventHandler(OnInnerDataChange);
                }
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Base.I_SMAPDocArray Data
		{
			get
			{
				return m_Data;
			}
		}
		/// <summary>
		/// Always sends a fresh EventArgs with the pager as sender; the argument e is not passed
		/// on.
		/// </summary>
		protected virtual void onDataChange_NEW(EventArgs e)
		{
			if (DataChange != null)
				DataChange(this, new EventArgs());
		}

        protected virtual void OnInnerDataChange(object sender, EventArgs e)
        {
            onDataChange_NEW(e);
        }

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int Count
		{
			get
			{
				return m_Count;
			}
			set
			{
				// Setting 0 is always allowed and zeroes PageCount.
				if (value == 0)
                {
                    m_Count = value;
                    PageCount = 0;
                    return;
				}
				else if (_DuringLoad)
				{
					m_Count = value;
					if (m_DocPerPage == 0)
					{
						throw new Exception("DocPerPage property cannot be zero");
					}
					else
					{
						// PageCount is the ceiling of Count / DocPerPage, e.g. 250 documents at
						// 100 per page gives 2 with remainder 50, so 3 pages.
						PageCount = m_Count / m_DocPerPage;
						if (m_Count % m_DocPerPage > 0)
						{
							PageCount += 1;
						}
					}
				}
				else
				{
					throw new Exception("Cannot change COUNT property ");
				}
			}
		}

		public void FirstPage()
		{
			Page = 1;
		}
		public void LastPage()
		{
			Page = PageCount;
		}
		/// <summary>
		/// A move past the last page (or, in PrevPage, before the first) throws ArgumentException
		/// in the Page setter, which is swallowed, so the call does nothing.
		/// </summary>
		public void NextPage()
		{
			try
			{
				Page += 1;
			}
			catch (System.ArgumentException)
			{

			}
		}
		public void PrevPage()
		{
			try
			{
				Page -= 1;
			}
			catch (System.ArgumentException)
			{

			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int Page
		{
			get
			{
				return m_Page;
			}
			set
			{
				// With no documents the page becomes 0, no load runs, and both the first- and
				// last-page events fire.
				if (this.Count == 0)
				{
					m_Page = 0;
					if (OnFirstPage != null)
					{
						OnFirstPage();
					}
					if (OnLastPage != null)
					{
						OnLastPage();
					}
                    onDataChange_NEW(new EventArgs());
					return;
				}
				else if (value > PageCount)
				{
					throw new System.ArgumentException("Page number cannot exceed number of pages");
				}
				else if (value < 1)
				{
					throw new System.ArgumentException("Page number cannot be lower than 1");
				}


				m_Page = value;

				// The previous page is cleared before the new slice is loaded into Data.
				Data.Clear();

				int RecordSetLowerLimit = 0;

				string proptemptable = null;
				// The offset is reversed only for descending order when sorting by an ID property
				// or by a document attribute; without a sort (Doc_nothing) the forward offset is
				// always used.
				if (SortByID_Prop != null || SortBYDOC != Base.DOCATTRIB.Doc_nothing)
				{
					// Descending order counts pages from the end: with Count 250 and 100 per page,
					// page 1 reads 100 rows from offset 150, and page 3 gives offset -50, so it
					// reads 100 + (-50) = 50 rows from offset 0.
					if (!SortOrderASC)
					{
						//descending 
						RecordSetLowerLimit = Count - m_Page * m_DocPerPage;
						int lim2 = 0;
						if (RecordSetLowerLimit < 1)
						{
							lim2 = m_DocPerPage + RecordSetLowerLimit;
							RecordSetLowerLimit = 0;
						}
						else
						{
							lim2 = m_DocPerPage;
						}


						// A local copy is needed because pg_LoadPage takes the pager by ref and
						// this cannot be passed by ref.
						Base.I_Pager Pgr = this;
						proptemptable = Base.DB.DBDoc.pg_LoadPage(ref Pgr, _TempTableSort, RecordSetLowerLimit, lim2);

					}
					else
					{
						//ASC
						RecordSetLowerLimit = (m_Page - 1) * m_DocPerPage;
						Base.I_Pager Pgr = this;
						proptemptable = Base.DB.DBDoc.pg_LoadPage(ref Pgr, _TempTableSort, RecordSetLowerLimit, m_DocPerPage);
					}
				}
				else
				{
					// Unsorted and ascending pages use the forward offset, e.g. page 3 at 100 per
					// page starts at row 200.
					RecordSetLowerLimit = (m_Page - 1) * m_DocPerPage;
					Base.I_Pager Pgr = this;
					proptemptable = Base.DB.DBDoc.pg_LoadPage(ref Pgr, _TempTableSort, RecordSetLowerLimit, m_DocPerPage);
				}

				// The per-page temp table only lives during this call; it is dropped right after,
				// so overrides must use it here.
				AfterPageLoaded(proptemptable);

				// '''''' Zrušení pracovní tabulky pro danou stránku dokumentů

				Base.DB.Administrative.DropTempTable(proptemptable);


				// ''''^^^^ Iniciaci všech událostí nastavujících PAGE jako poslední hodnotu count

                onDataChange_NEW(new EventArgs());
                // Handlers run after Data already holds the new page; with a single page both the
                // first- and last-page events fire.
                if (PageChanged != null)
					PageChanged();
				if (value == 1)
				{
					if (OnFirstPage != null)
					{
						OnFirstPage();
					}
				}
				if (value == PageCount)
				{
					if (OnLastPage != null)
					{
						OnLastPage();
					}
				}

				// Set only after a successful load; a rejected page number leaves it unchanged.
				_PageLoaded = true;
			}
		}



		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int PageCount
		{
			get
			{
				return m_PageCount;
			}
			set
			{
				m_PageCount = value;
			}
		}


		public void LoadAllPages()
		{
			if (Count == 0)
			{
				return;
			}

			// One page sized to hold all documents makes PageCount 1, so page 1 loads every
			// document at once.
			DocPerPage = Count;
			Page = 1;
		}

        #endregion
        #region RPT_Handling         

        [Category("SMAP")]
        public object Data_NEW
        {
            get
            {
                // Report data is the set of loaded documents taken from the inner array's ID
                // lookup.
                return this.m_Data.DocbyID.Values;
            }
        }
        object Base.I_Reportable_NEW.Data
        {
            get
            {
                return (Data_NEW);
            }
        }
        #endregion

        #region DataChange Event

        public event EventHandler DataChange;

		#endregion

		#region Query handling

		public void DB_LoadWithFilter()
		{
			onFilterChanged();
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Base.DBFilter Filter
		{
			get
			{
				// A filter is created on first read and hooked so that each AfterUpdate reloads
				// the pager.
				if (m_Filter == null)
				{
					m_Filter = new Base.DBFilter();
					m_Filter.AfterUpdate += onFilterChanged;
				}
				return m_Filter;
			}
			set
			{
				// The old filter is unhooked so that it can no longer trigger reloads once it is
				// replaced.
				if (m_Filter != null)
				{
					m_Filter.AfterUpdate -= onFilterChanged;
				}
				m_Filter = null;
				m_Filter = value;
				m_Filter.AfterUpdate += onFilterChanged;
			}
		}


		public void onFilterChanged()
		{
			// clear drops old temp tables and resets Count; _DuringLoad then stays true while the
			// temp tables are built, so Count can be set.
			clear();

			_DuringLoad = true;
			Loaded = false;

			_TempTableFilter = GetMaintempTable();


			//existuje filtrovaná tabulka

			if (string.IsNullOrEmpty(_TempTableFilter))
			{
				// Returning here leaves Count at 0 and _DuringLoad still true.
				return;
			}


			// Builds the sorted temp table from the filtered one; its name is what pg_LoadPage
			// pages through.
			_TempTableSort = Base.DB.DBDoc.Loadpager(this, _TempTableFilter);


			//existuje seřazená pagovaná tabulka s výsledky hledání

			if (string.IsNullOrEmpty(_TempTableSort))
			{
				return;
			}

			Loaded = true;

			_PageLoaded = false;
			// Count is locked again before the first page is opened.
			_DuringLoad = false;

			//načtení stránky s výsledky hledání
            if(StartPage <= 0)
            {
                // A stored start page of zero or below is reset to 1 before it is used.
                StartPage = 1;
            }
			Page = StartPage;
		}


		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Base.DOCATTRIB SortBYDOC
		{
			get
			{
				return m_SortDocAtt;
			}
			set
			{

                m_SortIDP = null;

                m_SortDocAtt = value;

                // ID_TYPE is stored as TYPE. Choosing an attribute clears any ID property
                // sort, and setting an ID property resets the attribute, so only one of them is in
                // effect.
                if (value == Base.DOCATTRIB.ID_TYPE)
                    m_SortDocAtt = Base.DOCATTRIB.TYPE;

            }
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Base.PagerSortIDInfo SortByID_Prop
		{
			get
			{
				return m_SortIDP;
			}
			set
			{
				m_SortDocAtt = Base.DOCATTRIB.Doc_nothing;
				m_SortIDP = value;
			}
		}

		#endregion
#region Method - SortId
         
		public void EventRememberStart()
		{
			m_Data.EventRememberStart();
		}

		public void EventRememberEnd()
		{
			m_Data.EventRememberEnd();
		}




		#endregion
		#region  pomocné funkce 
		/// <summary>
		/// Drops the temp tables, empties the page and zeroes Count and PageCount, leaving
		/// _DuringLoad false afterwards.
		/// </summary>
		public void clear()
		{
			deleteTempTbls();
			Data.Clear();
			_DuringLoad = true;
			Count = 0;
			_DuringLoad = false;
		}
		
		private void deleteTempTbls()
		{

			if (!string.IsNullOrEmpty(_TempTableFilter))
			{
				Base.DB.Administrative.DropTempTable(_TempTableFilter);
			}
			// When both names are equal the table is dropped only once.
			if (!string.IsNullOrEmpty(_TempTableSort) & _TempTableFilter != _TempTableSort)
			{
				Base.DB.Administrative.DropTempTable(_TempTableSort);
			}
		}
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int StartPage
        {
            get
            {
                // A start page past the end opens the last page, e.g. StartPage 7 with 3 pages
                // gives 3.
                return (m_StartPage <= PageCount) ? m_StartPage : PageCount;
            }
            set
            {
                m_StartPage = value;
            }
        }

        #endregion



		#region  Properties 

		[Category("SMAP"), DefaultValue(typeof(Base.PagerSortType), "AllDocs")]
		public Base.PagerSortType PagerType
		{
			get
			{
				return m_PagerType;
			}
			set
			{
				if (value != m_PagerType)
				{
					m_PagerType = value;
				}
			}
		}

		[Category("SMAP"), DefaultValue(100)]
		public int DocPerPage
		{
			get
			{
				return m_DocPerPage;
			}
			set
			{
				// Changing the page size recomputes PageCount with the same ceiling rule but does
				// not reload the current page.
				m_DocPerPage = value;

                if (Count > 0)
                {

					//1/0 nikdy nemùze nastat

					if (value == 0)
					{
						// A zero size is stored, but PageCount keeps its old value instead of
						// being divided by zero.
						return ;

					}



					//prepocitani countu
					PageCount = m_Count / m_DocPerPage;
					if (m_Count % m_DocPerPage > 0)
                    {
                        PageCount += 1;
                    }
                }



            }
		}

        [Category("SMAP"), DefaultValue(false)]
		[Description(" Ascending sort order")]
		public bool SortOrderASC
		{
			get
			{
				return m_SortOrderAsc;
			}
			set
			{
				m_SortOrderAsc = value;
            }
		}

		#endregion

		#region delegáti

		//umoznuje vyhledavat direktne bez nutnosti volat funkci get v gridu
		public Base.I_Document this[int id]
		{
			get
			{
				// Looks up a document by ID in the currently loaded page only.
				return Data[id];
			}
		}

		//umoznuje vyhledavat direktne bez nutnosti volat funkci get v gridu
		public Base.I_Document this[string Filepath]
		{
			get
			{
				return Data[Filepath];
			}
		}

		/// <summary>
		/// Enumerates only the documents of the loaded page, not the whole filtered result.
		/// </summary>
		public System.Collections.IEnumerator GetEnumerator()
		{
			return Data.GetEnumerator();
		}

		#endregion
    }
}
