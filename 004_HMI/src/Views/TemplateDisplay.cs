namespace HMI.Views {
}
