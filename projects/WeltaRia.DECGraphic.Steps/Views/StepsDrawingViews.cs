/*
 * Hosts a Windows Forms render control in WPF to show the unit's drawing, either in the
 * configurator or in a large window of its own. Construct rebuilds the hosted control from
 * settings, and setting PrimeContainers hands new primes to the control and redraws it.
 */
using System.Collections;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms.Integration;
using ZALDETIA.Controls.RenderControl;

namespace WeltaRia.DECGraphic.Steps.Views
{
    /// <summary>The unit's drawing in the steps configurator: a render control showing the prime containers it is given.</summary>
    public class StepsDrawingContainer : UserControl
    {
        /// <summary>
        /// This default control is used until Construct replaces it.
        /// </summary>
        private RenderControl _renderControl = new RenderControl();

        public StepsDrawingContainer()
        {
            Content = new WindowsFormsHost { Child = _renderControl };
        }

        /// <summary>Makes the render control anew with the settings.</summary>
        public void Construct(RenderControlConstructionParameters parameters)
        {
            // The current primes are carried over to the new control, so rebuilding the control
            // keeps the drawing.
            var primes = _renderControl.PrimeContainers;
            _renderControl = parameters.CreateRenderControl();
            _renderControl.PrimeContainers = primes;
            ((WindowsFormsHost)Content).Child = _renderControl;
        }

        public ArrayList PrimeContainers
        {
            get { return _renderControl.PrimeContainers; }
            // Setting the primes redraws at once; reading them does not.
            set { _renderControl.PrimeContainers = value; _renderControl.Redraw(); }
        }
    }

    /// <summary>The unit's drawing shown large, in a window of its own.</summary>
    public class DisplayDrawingLarge : Window
    {
        public DisplayDrawingLarge(CombinedProductSelectionAndDECConfiguration configInfo, RenderControlConstructionParameters parameters,
            ArrayList primeContainers, Collection<ResourceDictionary> dictionaries)
        {
            foreach (var dictionary in dictionaries)
            {
                Resources.MergedDictionaries.Add(dictionary);
            }

            Title = configInfo.FormTitle;
            // The window opens at a fixed size of 900 by 700.
            Width = 900;
            Height = 700;
            var drawing = new StepsDrawingContainer();
            // Construct runs before the primes are set, so the primes go to the configured control
            // and it redraws with them.
            drawing.Construct(parameters);
            drawing.PrimeContainers = primeContainers;
            Content = drawing;
        }
    }
}
