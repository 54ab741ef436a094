// Stand-in for Swashbuckle.Core and Swashbuckle.Examples (Swagger documentation of Web API
// routes), which no package registry here serves. Only the members the API's files use: the
// attributes keep what they are given, and nothing generates a Swagger document.
using System;
using System.Collections.Generic;
using System.Net;
using System.Web.Http.Description;

namespace Swashbuckle.Swagger.Annotations
{
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Class, AllowMultiple = true)]
    public class SwaggerResponseAttribute : Attribute
    {
        public SwaggerResponseAttribute(HttpStatusCode statusCode, string description = null, Type type = null)
        {
            StatusCode = (int)statusCode;
            Description = description;
            Type = type;
        }

        public int StatusCode { get; private set; }
        public string Description { get; set; }
        public Type Type { get; set; }
    }
}

namespace Swashbuckle.Examples
{
    public interface IExamplesProvider
    {
        object GetExamples();
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class SwaggerRequestExampleAttribute : Attribute
    {
        public SwaggerRequestExampleAttribute(Type requestType, Type examplesProviderType)
        {
            RequestType = requestType;
            ExamplesProviderType = examplesProviderType;
        }

        public Type RequestType { get; private set; }
        public Type ExamplesProviderType { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class SwaggerResponseExampleAttribute : Attribute
    {
        public SwaggerResponseExampleAttribute(HttpStatusCode statusCode, Type examplesProviderType)
        {
            StatusCode = statusCode;
            ExamplesProviderType = examplesProviderType;
        }

        public HttpStatusCode StatusCode { get; private set; }
        public Type ExamplesProviderType { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class SwaggerResponseHeaderAttribute : Attribute
    {
        public SwaggerResponseHeaderAttribute(HttpStatusCode statusCode, string name, string type, string description)
        {
            StatusCode = statusCode;
            Name = name;
            Type = type;
            Description = description;
        }

        public HttpStatusCode StatusCode { get; private set; }
        public string Name { get; private set; }
        public string Type { get; private set; }
        public string Description { get; private set; }
    }
}

namespace Swashbuckle.Swagger
{
    public class SchemaRegistry
    {
    }

    public class Parameter
    {
        public string name;
        public string @in;
        public string type;
        public bool? required;
    }

    public class Operation
    {
        public IList<string> consumes;
        public IList<Parameter> parameters;
    }

    public interface IOperationFilter
    {
        void Apply(Operation operation, SchemaRegistry schemaRegistry, ApiDescription apiDescription);
    }
}
