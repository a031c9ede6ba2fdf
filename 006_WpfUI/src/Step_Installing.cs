/*
 * Drives the installing-stage view. It watches the shared InstallStep for stage changes,
 * re-announces its enabled flag, and starts or stops InstallUI.TimerSlider. ImgRender exposes the
 * current slide image with change notification, and a flag-gated helper steps an index through
 * ZwRes.ZwResInstance.ImgSliderImages.
 */
using System;
using System.Linq;
using System.Windows.Media.Imaging;
using System.Windows;
using System.ComponentModel;
using System.Threading;

namespace WpfUI
{
    public  class Step_Installing : PropertyChangedNotifyBase
    {
        private InstallStep m_step;
        private int index = 0;
        public Step_Installing(InstallStep step)
        {
            m_step = step;    
            // Every InstallState set on the shared step reaches StepPropertyChanged through this
            // subscription.
            m_step.PropertyChanged += new PropertyChangedEventHandler(StepPropertyChanged);
        }

        public void StepPropertyChanged(object sender, PropertyChangedEventArgs args)
        {

            if (args.PropertyName == "InstallState")
            {
                // Step_Installing_Enabled is computed from InstallState, so bindings must be told
                // to re-read it whenever the stage changes.
                OnPropertyChanged("Step_Installing_Enabled");

                if (m_step.InstallState == InstallStep.InstallStateType.kInstalling)
                {
                    // The slider timer runs only while the stage is kInstalling; any other stage
                    // stops it.
                    InstallUI.TimerSlider.Start();
                }
                else
                {
                    InstallUI.TimerSlider.Stop();

                }
            }



        }

        public bool Step_Installing_Enabled
        {
            get
            {
                // The AND keeps only the kInstalling bit, and a non-zero result converts to true:
                // kInstalling (0x2) & 0x2 = 2 gives true, and kPreInstall (0x1) & 0x2 = 0 gives
                // false.
                return Convert.ToBoolean(m_step.InstallState & InstallStep.InstallStateType.kInstalling);
            }
        }
 
        private void CompositionTarget_Rendering(object sender, EventArgs e)
        {
            
            // The flag is cleared below, so each time it is raised the image advances at most
            // once.
            if (m_bIsRendering)
            {

                // With three images, successive passes show images 0, 1 and 2; the next pass only
                // resets index to 0 and leaves ImgRender unchanged.
                if (index < ZwRes.ZwResInstance.ImgSliderImages.Count)
                {
                    ImgRender = ZwRes.ZwResInstance.ImgSliderImages[index];
                    index++;
                }
                else
                {
                    index = 0;
                }
                m_bIsRendering = false;
            }
        }

        private void bw_DoWork(object sender, DoWorkEventArgs e)
        {
            while (true)
            {
                m_bIsRendering = true;
                // The loop raises the flag every five seconds and never exits.
                System.Threading.Thread.Sleep(5000);
            }
         
        }

        private BitmapImage m_biRender;

        private bool m_bIsRendering;
        public BitmapImage ImgRender
        {
            get
            {
                return m_biRender;
            }

            set
            {
                // Listeners are notified only when the reference actually changes.
                if (m_biRender != value)
                {
                    m_biRender = value;
                    OnPropertyChanged("ImgRender");
                }
            }
        }
    }
}
