/*
 * Shows a hierarchical employee grid built from a shared in-memory list of Model records.
 * Page_Load fills that list and, on a first load, binds the top-level rows. After that the grid
 * drives the data through its events: NeedDataSource rebuilds the top-level rows,
 * NeedChildDataSource queries the children of an expanded row, and paging and sorting only set
 * grid state. Each query projects rows into anonymous objects, and ListToDataTable turns them into
 * a DataTable through reflection.
 */
using Demos.common.controls;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

namespace NPOI
{
    public partial class _Default : System.Web.UI.Page
    {
        /// <summary>
        /// Static, so every request and every user shares one list; it is filled on a first
        /// (non-postback) load or on any load that finds it empty, and postbacks read whatever was last left here.
        /// </summary>
        public static List<Model> ListTable = null;

        /// <summary>
        /// Handlers are attached here, early in the page lifecycle, so they are in place before the
        /// grid raises its events later in the request.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            Grid1.NeedRebind += OnNeedRebind;
            Grid1.NeedDataSource += OnNeedDataSource;
            Grid1.NeedChildDataSource += OnNeedChildData;
            Grid1.PageIndexChanged += OnPageChanged;
            Grid1.SortCommand += OnSort;
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            // The list is refilled on every first load and whenever the static field is still
            // null, for example in a fresh application domain.
            if (!this.Page.IsPostBack || ListTable == null)
            {
                IList<Model> listDate = new List<Model>
                {
                  new Model(){ParentId="001000",ChildId="001000", UserName="Bill",Department="IT",IsWork=1},
                  new Model(){ParentId="001000",ChildId="001001", UserName="Bil2",Department="IT",IsWork=1},
                  new Model(){ParentId="001000",ChildId="001002", UserName="Bil3",Department="IT",IsWork=1},
                  new Model(){ParentId="001002",ChildId="001007", UserName="Bil4",Department="IT",IsWork=1},

                  new Model(){ParentId="002000",ChildId="002000", UserName="Bil5",Department="PUR",IsWork=1},
                  new Model(){ParentId="002000",ChildId="002001", UserName="Bil6",Department="PUR",IsWork=1},
                  new Model(){ParentId="002001",ChildId="002002", UserName="Bil7",Department="PUR",IsWork=0},
                  new Model(){ParentId="002002",ChildId="002003", UserName="Bil8",Department="PUR",IsWork=1},
                  new Model(){ParentId="002002",ChildId="002004", UserName="Bil9",Department="PUR",IsWork=1},
                  new Model(){ParentId="002002",ChildId="002005", UserName="Bila",Department="PUR",IsWork=1},

                  new Model(){ParentId="003000",ChildId="003000", UserName="Bilc",Department="PE",IsWork=1},

                  new Model(){ParentId="004000",ChildId="004000", UserName="Bilb",Department="ME",IsWork=1},
                  new Model(){ParentId="004000",ChildId="004001", UserName="Bild",Department="ME",IsWork=0},
                  new Model(){ParentId="004000",ChildId="004002", UserName="Bile",Department="ME",IsWork=1},
                  new Model(){ParentId="004000",ChildId="004003", UserName="Bilf",Department="ME",IsWork=1}
                };

                // The cast succeeds because the initializer above built a List<Model>.
                ListTable = listDate as List<Model>;

                // A postback that only had to refill the list binds nothing here and leaves
                // binding to the grid's events.
                if (!this.Page.IsPostBack)
                {
                    // Server-side called events
                    buildTopLevel();
                    Grid1.DataBind();
                }
            }
        }

        private void buildTopLevel()
        {
            // A row is top level when ParentId equals ChildId. In the sample data that gives four
            // rows: 001000, 002000, 003000 and 004000.
            var result = from row in ListTable
                         where
                             (row.ParentId == row.ChildId)
                         select new { row.ChildId, row.UserName, row.Department, row.IsWork };
            DataTable table = new DataTable("Employee");
            table = ListToDataTable(result);
            Grid1.DataSource = table;
        }

        public void OnNeedRebind(object sender, EventArgs oArgs)
        {
            // Rebind the grid in order to trigger a server-side event.
            Grid1.DataBind();
        }

        public void OnNeedDataSource(object sender, EventArgs oArgs)
        {
            buildTopLevel();
        }

        public void OnNeedChildData(object sender, MimeVex.Web.UI.GridNeedChildDataSourceEventArgs args)
        {
            #region using Linq to query ListTable
            // Selects the rows whose ParentId is the expanded item's ChildId, leaving out the
            // item's own self-referencing row. Expanding 002000 yields only 002001, expanding
            // 002001 yields 002002, and expanding 002002 yields 002003 through 002005.
            var result = from row in ListTable
                         where
                             ((row.ParentId == args.Item["ChildId"].ToString()) && (row.ChildId != args.Item["ChildId"].ToString()))

                         select new { row.ChildId, row.UserName, row.Department, row.IsWork };

            DataTable table = new DataTable("Employee");
            table = ListToDataTable(result);
            args.DataSource = table;
            #endregion
        }

        public void OnPageChanged(object sender, MimeVex.Web.UI.GridPageIndexChangedEventArgs oArgs)
        {
            // Only records the new page index; no rows are rebuilt in this handler.
            Grid1.CurrentPageIndex = oArgs.NewIndex;
        }

        public void OnSort(object sender, MimeVex.Web.UI.GridSortCommandEventArgs oArgs)
        {
            // Stores the sort expression exactly as the grid sent it.
            Grid1.Sort = oArgs.SortExpression;
        }

        /// <summary>Convert List + Linq <T> to DataTable
        /// </summary>
        public static DataTable ListToDataTable<T>(IEnumerable<T> data)
        {
            // Each public property of T becomes one column with the property's name and type, so
            // the grid's column keys, such as "ChildId", come from the LINQ projection.
            PropertyInfo[] properties = typeof(T).GetProperties();
            DataTable dataTable = new DataTable();

            foreach (PropertyInfo property in properties)
                dataTable.Columns.Add(property.Name, property.PropertyType);


            // Empty input gives a table that has the columns but no rows.
            foreach (T t in data)
            {
                DataRow row = dataTable.NewRow();
                // Values are read by reflection for each row, matched to columns by property name.
                foreach (PropertyInfo property in properties)
                    row[property.Name] = property.GetValue(t, null);

                dataTable.Rows.Add(row);
            };
            return dataTable;
        }
    }
}
