namespace Meltazo.Calibration.Tamhini.IntermediateCode
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using Newtonsoft.Json;
/// <summary>
/// Controller Set.
/// </summary>
    public class ControllerSet
    {
        /// <summary>
        /// The lazy singleton is not locked, so two threads on first access could each build their
        /// own instance.
        /// </summary>
        private static ControllerSet s_controllerSet;
        private IEnumerable<string> m_controllerList;
        private Dictionary<string, string> m_existingControllers;

        // Explicit static constructor to tell C# compiler
        // not to mark type as beforefieldinit
        static ControllerSet()
        {
        }

        private ControllerSet()
        {
        }
        /// <summary>
        /// Gets the instance.
        /// </summary>
        /// <value>The instance.</value>
        public static ControllerSet Instance
        {
            get
            {
                if (s_controllerSet == null)
                {
                    s_controllerSet = new ControllerSet();
                }

                return s_controllerSet;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [test mode].
        /// </summary>
        /// <value><c>true</c> if [test mode]; otherwise, <c>false</c>.</value>
        public bool TestMode { get; set; }

        /// <summary>
        /// Gets the controllers.
        /// </summary>
        /// <value>The controllers.</value>
        public IReadOnlyList<string> Controllers
        {
            get
            {
                // Each read rescans and deserialises every definition file, and resets the
                // invalid-controller message.
                return this.ControllerList.Keys.ToList();
            }
        }
        /// <summary>
        /// Gets or sets the controller list.
        /// </summary>
        /// <value>The controller list.</value>
        public IEnumerable<string> ControllerSetList
        {
            get
            {
                // In test mode the assigned list is returned as set and the folder is never read.
                if (this.TestMode)
                {
                    return this.m_controllerList;
                }
                else
                { 
                    var defaultDocumentsFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments);
                    
                    var contollersFolder = defaultDocumentsFolder + Path.DirectorySeparatorChar + "Meltazo CARTO - Generate" +
                                           Path.DirectorySeparatorChar + "Controllers";
                    // A ControllersFolder setting in the host's config file, where given, names the folder instead.
                    contollersFolder = System.Configuration.ConfigurationManager.AppSettings["ControllersFolder"] ?? contollersFolder;
                    if (Directory.Exists(contollersFolder))
                    {
                        // Only *.json files directly in the folder are read; subfolders are
                        // ignored.
                        this.m_controllerList = Directory.GetFiles(contollersFolder, "*.json");
                        return this.m_controllerList;
                    }
                    else
                    {
                        // A missing folder gives an empty list rather than an error.
                        return new List<string>();
                    }
                }
            }
            set
            {
                this.m_controllerList = value;
            }          
        }

        /// <summary>
        /// Gets the invalid controller found message.
        /// </summary>
        /// <value>The invalid controller found message.</value>
        public string InvalidControllerFoundMessage { get; private set; }
        
        private Dictionary<string, string> ControllerList
        {
            get
            {
                this.InvalidControllerFoundMessage = string.Empty;
                Dictionary<string, string> controllerList = new Dictionary<string, string>();
                this.m_existingControllers = new Dictionary<string, string>();
                JsonSerializer serializer = JsonSerializer.Create();
                foreach (string file in this.ControllerSetList)
                {
                    using (TextReader sr = new StreamReader(file))
                    {
                        // A malformed JSON file throws out of this getter and stops the scan of
                        // later files.
                        InstructionSet instructionSet = serializer.Deserialize<InstructionSet>(new JsonTextReader(sr));

                        if (instructionSet != null && !string.IsNullOrEmpty(instructionSet.Controller))
                        {
                            // On duplicate controller names the first file found wins and only a
                            // message is recorded.
                            if (!controllerList.ContainsKey(instructionSet.Controller))
                            {
                                controllerList.Add(instructionSet.Controller, file);
                                this.m_existingControllers.Add(instructionSet.Controller,instructionSet.PreferredEncoding);
                            }
                            else
                            {
                                this.InvalidControllerFoundMessage = "Duplicate controller name files found";
                            }
                        }
                        else
                        {
                            // A file without a controller name is ignored without a message only
                            // when its path contains "input.json".
                            if (!file.Contains("input.json"))
                            {
                                this.InvalidControllerFoundMessage = "Unsupported controller files found";
                            }
                        }
                    }                        
                }

                return controllerList;
            }
        }

        /// <summary>
        /// Gets the name of the controller definition file.
        /// </summary>
        /// <param name="controllerName">Name of the controller.</param>
        /// <returns>The matching definition file for the controller.</returns>
        public string GetControllerDefinitionFile(string controllerName)
        {
            // An unknown or empty name gives an empty path.
            string definitionFile = string.Empty;
            if (!string.IsNullOrEmpty(controllerName) && this.ControllerList.ContainsKey(controllerName))
            {
                // ControllerList is rebuilt on each access, so this reads every definition file
                // twice.
                definitionFile = this.ControllerList[controllerName].ToString();
            }

            return definitionFile;
        }

        /// <summary>
        /// Gets the controller preferred encoding.
        /// </summary>
        /// <param name="controllerName">Name of the controller.</param>
        /// <returns>The preferred encoding of the controller.</returns>
        public string GetControllerPreferredEncoding(string controllerName)
        {
            // Filled only by a ControllerList read; an unknown name, or a call before any scan,
            // throws KeyNotFoundException.
            return m_existingControllers[controllerName];
        }
    }
}
