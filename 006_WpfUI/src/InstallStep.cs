/*
 * Holds the installer's current stage and the three step view models that watch it. Each step is
 * built with a reference back to this instance, so setting InstallState raises a PropertyChanged
 * notification that the steps can react to.
 */
namespace WpfUI
{
    public class InstallStep : PropertyChangedNotifyBase
    {
        public InstallStep()
        {
            m_preInstall = new Step_PreInstall(this);       //initialize the preinstall step view
            m_Installing = new Step_Installing(this);//initialize the installing step view
            m_postInstall = new Step_PostInstall(this);//initialize the postinstall step view
        }


        public Step_PreInstall m_preInstall
        {
            get;
            private set;
        }

        public Step_Installing m_Installing
        {
            get;
            private set;
        }

        public Step_PostInstall m_postInstall
        {
            get;
            private set;
        }

        /// <summary>
        /// The values are separate bit flags, so a step can test for its stage with a bitwise AND.
        /// </summary>
        public enum InstallStateType
        {
            kPreInstall = 0x1,
            kInstalling = 0x2,
            kPostIntall = 0x4
        }

        private InstallStateType m_InstallState = InstallStateType.kPreInstall;
        public InstallStateType InstallState
        {
            get { 
                return this.m_InstallState;
            }

            set
            {
                this.m_InstallState = value;
                // This notification is raised on every set, even when the value has not changed.
                this.OnPropertyChanged("InstallState");
            }
        }

    }
}
