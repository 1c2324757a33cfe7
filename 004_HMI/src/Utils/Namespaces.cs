// Namespaces that using lines of this library name and from which no type is used here.
namespace HMI.App { }
namespace HMI.Drawing { }
namespace HMI.AnimationRules { }
namespace HMI.Actions { }
namespace HMI.Widgets { }
namespace HMI.Gestures { }
namespace HMI.DataBind { }
