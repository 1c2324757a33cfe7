namespace HMI.Core
{
    /// <summary>
    /// Says where a referenced object is looked up.
    /// </summary>
    public enum CoreObjectRefType 
	{ 
		InvalidRef, 
		ProjectRef, 
		PanelRef, 
		PartRef,
		ParentRef
	}

	/// <summary>
	/// Same scopes as object references, plus local and remote variables.
	/// </summary>
	public enum CoreValueRefType
	{ 
		InvalidRef, 
		ProjectRef, 
		PanelRef, 
		PartRef,
		ParentRef, 
		LocalVarRef, 
		RemoteVarRef 
	}
}
