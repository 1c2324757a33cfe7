using HMI.Core;

namespace HMI.Variables
{
    /// <summary>
    /// Represents a Remote Device Variable
    /// </summary>
    public class RemoteVariable : Variable
    {
        protected bool isUpdating;

		public string Address
		{
			get; set;
		}

        /// <summary>
        /// Gets or sets the bit offset
        /// </summary>
        public int BitOffset
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the bit width
        /// </summary>
        public int BitWidth
        {
            get;
            set;
        }

        public RemoteVariable(CoreStruct theCoreStruct)
            : base(theCoreStruct)
        {
        }

        public override void InitializeAllMembers()
        {
            // The flag is true only while members are initialized, so overrides can tell
            // initialization apart from live updates.
            isUpdating = true;
            base.InitializeAllMembers();

            isUpdating = false;
        }

        protected override void PostInitialize()
        {
            base.PostInitialize();

            // The quality flag always starts false, after base initialization, so no value counts
            // as good before an update sets it.
            coreStruct.SetMemberBoolValue("IsQualityGood", false);
        }

        public override void UpdateMember(CoreObject member)
        {
            base.UpdateMember(member);
        }
    }
}
