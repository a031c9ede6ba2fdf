/*
 * Provides an image-skinned WPF button that swaps its Background among normal, hover, pressed and
 * disabled ImageBrushes. Init builds the brushes from bitmaps and applies the one matching
 * IsEnabled. The mouse handlers then switch brushes as the pointer enters, leaves, presses and
 * releases, and they track whether the pointer is inside. ZwBtnIsEnabledChanged resets both
 * background and foreground from IsEnabled.
 */
using System;
using System.Windows.Media;
using System.Windows;
using System.Windows.Media.Imaging;
using System.Windows.Input;


namespace WpfUI
{
    public partial class ZwButton : System.Windows.Controls.Button
    {
        /// <summary>
        /// This is true between MouseEnter and MouseLeave; MouseLeftButtonUp reads it to choose
        /// hover or normal after a press.
        /// </summary>
        private bool m_bIsMouseIn = false;
        private ImageBrush m_ibNormal;
        private ImageBrush m_ibHover;
        private ImageBrush m_ibPressed;
        private ImageBrush m_ibDisable;

        public ZwButton()
            : base()
        {
            InitializeComponent();

            try
            {
                this.Background = m_ibNormal;
            }
            catch (Exception)
            {
                throw;
            }

            MouseLeave += new System.Windows.Input.MouseEventHandler(ZwBtn_MouseLeave);
            MouseEnter += new System.Windows.Input.MouseEventHandler(ZwBtn_MouseEnter);
            // Passing true for handledEventsToo matters because Button marks left-button events as
            // handled itself, so without it these handlers would not run on ordinary clicks.
            AddHandler(System.Windows.Controls.Button.MouseLeftButtonDownEvent, (MouseButtonEventHandler)ZwBtn_MouseLeftButtonDown, true);
            AddHandler(System.Windows.Controls.Button.MouseLeftButtonUpEvent, (MouseButtonEventHandler)ZwBtn_MouseLeftButtonUp, true);
        }
        public ImageBrush IbNormal
        {
            get
            {
                return m_ibNormal;
            }
            set
            {
                m_ibNormal = value;
            }
        }

        public ImageBrush IbHover
        {
            get
            {
                return m_ibHover;
            }
            set
            {
                m_ibHover = value;
            }
        }

        public ImageBrush IbPressed
        {
            get
            {
                return m_ibPressed;
            }
            set
            {
                m_ibPressed = value;
            }
        }

        public ImageBrush IbDisable
        {
            get
            {
                return m_ibDisable;
            }
            set
            {
                m_ibDisable = value;
            }
        }

        /// <summary>
        /// biNormal, biHover and biPressed are wrapped as given. Only biDisable is checked for
        /// null, and when it is null the disabled look reuses the normal brush.
        /// </summary>
        public void Init(BitmapImage biNormal, BitmapImage biHover, BitmapImage biPressed, BitmapImage biDisable)
        {
            try
            {
                IbNormal = new ImageBrush(biNormal);
                IbHover = new ImageBrush(biHover);
                IbPressed = new ImageBrush(biPressed);
                if (biDisable != null)
                {
                    IbDisable = new ImageBrush(biDisable);
                }
                else
                {
                    IbDisable = IbNormal;
                }

                // The brush is applied at once, so a button that is already disabled shows the
                // disabled brush without waiting for a state change.
                this.Background = this.IsEnabled ? IbNormal : IbDisable;
            }
            catch (Exception)
            {
                throw;
            }
        }

        private void ZwBtn_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
            m_bIsMouseIn = false;

            // The null check keeps the current background if Init has not supplied brushes yet,
            // and disabled buttons ignore hover changes.
            if (this.IsEnabled && m_ibNormal != null)
            {
                this.Background = m_ibNormal;
            }
        }
        private void ZwBtn_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e)
        {
            m_bIsMouseIn = true;

            if (this.IsEnabled && m_ibHover != null)
            {
                this.Background = m_ibHover;
            }
        }

        private void ZwBtn_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // The same rule applies as on hover: the pressed brush is shown only when enabled and
            // set.
            if (this.IsEnabled && m_ibPressed != null)
            {
                this.Background = m_ibPressed;
            }
        }

        private void ZwBtn_MouseLeftButtonUp(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            if (this.IsEnabled)
            {
                // If the pointer is still over the button on release, the hover look returns;
                // otherwise the normal brush is restored.
                if (m_bIsMouseIn)
                {
                    this.Background = m_ibHover;
                }
                else
                {
                    this.Background = m_ibNormal;
                }
            }
        }

        private void ZwBtnIsEnabledChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // When disabled, this uses m_ibDisable, which Init sets to the normal brush if no
            // disabled bitmap was given.
            this.Background = this.IsEnabled ? m_ibNormal : m_ibDisable;
            // When enabled, the shared BrushBtnNormalFG is used; when disabled, a new
            // SolidColorBrush is built from ColorDisBtnFG on each change.
            this.Foreground = IsEnabled ? ZwRes.BrushBtnNormalFG : new SolidColorBrush(ZwRes.ZwResInstance.ColorDisBtnFG);
        }
    }
}
