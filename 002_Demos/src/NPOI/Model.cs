/*
 * Holds one record of four strings and one integer, each exposed through a property that reads or
 * writes its backing field without any checks.
 */
namespace NPOI {
    public class Model {
        private string parentId;
        private string childId;
        private string userName;
        private string department;
        private int isWork;
        public string ParentId { get => parentId; set => parentId = value; }
        public string ChildId { get => childId; set => childId = value; }
        public string UserName { get => userName; set => userName = value; }
        public string Department { get => department; set => department = value; }
        /// <summary>
        /// Typed as int rather than bool, so any integer is accepted; nothing here limits it to
        /// particular values.
        /// </summary>
        public int IsWork { get => isWork; set => isWork = value; }
    }
}
